Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xunit

' Drives the control as a page does: placed on a Page, its child boxes found by id, the posted
' text set on them and the button's click raised as a postback.
Public Class AgeCalWCCTests

    ''' <summary>
    ''' Adding the controls to one Page lets FindControl reach their child boxes and gives each
    ''' instance its own ClientIDs; the returned page is not needed by the callers.
    ''' </summary>
    Private Shared Function OnPage(ParamArray controls As AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC()) As Page
        Dim p As New Page With {.EnableEventValidation = False}
        For Each c In controls
            p.Controls.Add(c)
        Next
        Return p
    End Function

    ''' <summary>
    ''' Renders only the child control with the given id, so assertions see that box's markup alone.
    ''' </summary>
    Private Shared Function Html(c As Control, id As String) As String
        Dim w As New StringWriter
        c.FindControl(id).RenderControl(New HtmlTextWriter(w))
        Return w.ToString()
    End Function

    ''' <summary>
    ''' Sets the box text as a postback would, then raises the button's click directly through
    ''' IPostBackEventHandler and returns the label's markup afterwards.
    ''' </summary>
    Private Shared Function Click(c As Control, name As String, dob As String) As String
        CType(c.FindControl("txtName"), TextBox).Text = name
        CType(c.FindControl("txtDOB"), TextBox).Text = dob
        CType(c.FindControl("btnResult"), IPostBackEventHandler).RaisePostBackEvent("")
        Return Html(c, "lblResult")
    End Function

    ''' <summary>
    ''' The 00 format pads each number to two digits, so 5 months appears as 05.
    ''' </summary>
    Private Shared Function Age(name As String, years As Integer, months As Integer, days As Integer) As String
        Return String.Format("<b>{0}</b> your age is <b>{1:00}</b> year(s), <b>{2:00}</b> month(s) and <b>{3:00}</b> day(s)", name, years, months, days)
    End Function

    <Fact>
    Public Sub RendersTheSetPropertiesOrTheDefaults()
        Dim c As New AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC With {.Name = "Ann", .DOB = #2000-01-15#, .ButtonCaption = "Go"}
        Dim blank As New AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC
        OnPage(c, blank)

        Assert.Contains("value=""Ann""", Html(c, "txtName"))
        ' The expected value comes from CStr under the culture the test runs in.
        Assert.Contains("value=""" & CStr(#2000-01-15#) & """", Html(c, "txtDOB"))
        Assert.Contains("value=""Go""", Html(c, "btnResult"))
        Assert.Equal("<span id=""" & c.FindControl("lblResult").ClientID & """></span>", Html(c, "lblResult"))
        Assert.Contains("value=""Result""", Html(blank, "btnResult"))
        ' An instance whose DOB was never set shows today's date.
        Assert.Contains("value=""" & CStr(Today) & """", Html(blank, "txtDOB"))
    End Sub

    <Fact>
    Public Sub ClickShowsTheAgeOrIncorrectDate()
        Dim c As New AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC
        OnPage(c)
        Dim t = Today

        ' Born on 1 January twenty years ago, so on 10 March the result is 20 years, 02 months and
        ' 09 days; the & in the name must come back encoded as &amp;.
        Assert.Contains(Age("Ann &amp; Co", 20, t.Month - 1, t.Day - 1), Click(c, "Ann & Co", (t.Year - 20) & "-01-01"))
        ' Month 31 cannot be parsed, so the label shows the red error text instead of an age.
        Assert.Contains("<font color=red>Incorrect Date.</font>", Click(c, "Ann", "31/31/2000"))
    End Sub

    <Fact>
    Public Sub TwoInstancesKeepTheirOwnBoxesAndLabels()
        Dim a As New AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC
        Dim b As New AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC
        OnPage(a, b)

        Assert.NotEqual(a.FindControl("txtName").ClientID, b.FindControl("txtName").ClientID)
        Assert.NotEqual(a.FindControl("txtDOB").ClientID, b.FindControl("txtDOB").ClientID)
        ' Clicking a must leave b's label empty, so the two instances share no result state.
        Assert.Contains("Incorrect Date.", Click(a, "Ann", "not a date"))
        Assert.Equal("", CType(b.FindControl("lblResult"), Label).Text)
    End Sub

    <Fact>
    Public Sub BorrowsThirtyDaysThenAMonthThroughMonthZero()
        ' Born on 31 December: before the 31st a month is borrowed as 30 days, then twelve months
        ' are borrowed from the year (in January the month passes through 0). On the 31st only the
        ' months are borrowed.
        Dim c As New AgeCalWCC.AgeCalWebCustomControls.AgeCalWCC
        OnPage(c)
        Dim t = Today
        ' For example, on 10 March: 10 minus 31 borrows 30 days to give 9; 3 minus 12 minus 1
        ' borrows 12 months to give 2; 21 years become 20.
        Dim expected = If(t.Day < 31, Age("Ann", 20, t.Month - 1, t.Day - 1), Age("Ann", 20, t.Month, 0))

        Assert.Contains(expected, Click(c, "Ann", (t.Year - 21) & "-12-31"))
    End Sub
End Class
