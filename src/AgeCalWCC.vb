' Renders an age calculator as an ASP.NET composite control: a name box, a date-of-birth box, a
' button and a result label, laid out inside literal HTML table markup. The Name, DOB and
' ButtonCaption properties only seed the child controls when CreateChildControls builds them, and
' later input goes through the text boxes. Clicking the button reads both boxes, computes the
' years, months and days between the typed date and now, and writes an HTML string into the label.
Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic

Public Class AgeCalWCC
    Inherits System.Web.UI.Control
    Implements INamingContainer

    Private txtName As New TextBox
    Private txtDOB As New TextBox
    Private btnResult As New Button
    Private lblResult As New Label

    ''' <summary>
    ''' The formatted string is converted back to a Date, so the default is today with no time part.
    ''' </summary>
    Private _DOB As Date = Format(Now, "yyyy-MM-dd")
    Private _Name As String
    Private _ButtonCaption As String = "Result"

    Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    Property DOB() As Date
        Get
            Return _DOB
        End Get
        Set(ByVal Value As Date)
            _DOB = Value
        End Set
    End Property

    Property ButtonCaption() As String
        Get
            Return _ButtonCaption
        End Get
        Set(ByVal Value As String)
            _ButtonCaption = Value
        End Set
    End Property

    Protected Overrides Sub CreateChildControls()
        Dim s As String = ""
        s = s & "<table id='tblAgeCalWCC' width='100%'border='0'>"
        s = s & "<tr>"
        s = s & "<td width='25%'>&nbsp;</td>"
        s = s & "<td width='10%'>&nbsp;</td>"
        s = s & "<td width='25%'>&nbsp;</td>"
        s = s & "<td width='16%'>&nbsp;</td>"
        s = s & "<td width='24%'>&nbsp;</td>"
        s = s & "</tr>"

        s = s & "<tr>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td><font face='Verdana, Arial, Helvetica, sans-serif'>Name:</font></td>"
        s = s & "<td>"

        ' Markup and child controls are added alternately so that each box sits inside the table
        ' cell opened just before it.
        Me.Controls.Add(New LiteralControl(s))
        txtName.ID = "txtName"
        txtName.Text = _Name
        Me.Controls.Add(txtName)
        s = ""
        s = s & "</td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "</tr>"

        s = s & "<tr>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td><font face='Verdana, Arial, Helvetica, sans-serif'>DOB:</font></td>"
        s = s & "<td>"

        Me.Controls.Add(New LiteralControl(s))
        txtDOB.ID = "txtDOB"
        ' The Date is turned into text implicitly, and AgeCalFun must later parse that text back
        ' with IsDate.
        txtDOB.Text = DOB
        Me.Controls.Add(txtDOB)
        s = ""
        s = s & "</td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "</tr>"


        s = s & "<tr>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td colspan='2' align=center>&nbsp;"

        Me.Controls.Add(New LiteralControl(s))
        btnResult.ID = "btnResult"
        btnResult.Text = _ButtonCaption
        Me.Controls.Add(btnResult)
        ' The handler is attached each time the controls are built, so on postback the button is
        ' rebuilt with the same ID and its Click reaches btnResult_Click.
        AddHandler btnResult.Click, AddressOf btnResult_Click
        s = ""
        s = s & "</td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "</tr>"

        s = s & "<tr>"
        s = s & "<td>&nbsp;</td>"
        s = s & "<td colspan='3'>&nbsp;<font face='Verdana, Arial, Helvetica, sans-serif'>"

        Me.Controls.Add(New LiteralControl(s))
        lblResult.ID = "lblResult"
        lblResult.Text = ""
        Me.Controls.Add(lblResult)
        s = ""
        s = s & "</font></td>"
        s = s & "<td>&nbsp;</td>"
        s = s & "</tr>"


        s = s & "</table>"


        Me.Controls.Add(New LiteralControl(s))

    End Sub

    Private Sub btnResult_Click(ByVal obj As Object, ByVal e As EventArgs)
        ' Uses the boxes' current text, not the Name and DOB properties.
        lblResult.Text = AgeCalFun(txtName.Text, txtDOB.Text)

    End Sub
    Private Function AgeCalFun(ByVal Name As String, ByVal DOB As String) As String
        Dim sAge As String
        Dim iNowD, iNowY, iNowM, iBirD, iBirY, iBirM, iDay, iMonth As Integer
        If IsDate(DOB) Then

            Dim iAgeY As Integer
            iBirY = Year(DOB)
            iBirM = Month(DOB)
            iBirD = Microsoft.VisualBasic.Day(DOB)
            iNowY = Year(Now)
            iNowM = Month(Now)
            iNowD = Microsoft.VisualBasic.Day(Now)

            ' Calculate Number of Days for Current Month
            If iNowD < iBirD Then
                ' Borrows a month as a flat 30 days. For a birth date of 20 May 2000 and today 10
                ' March 2024, the day becomes 40 and the month 2; then 2 < 5, so the month becomes
                ' 14 and the year 2023, giving 23 years, 9 months and 20 days.
                iNowD = iNowD + 30
                iNowM = iNowM - 1
            End If

            ' Borrows a year when the current month is still before the birth month.
            If iNowM < iBirM Then
                iNowM = iNowM + 12
                iNowY = iNowY - 1
            End If
            iDay = iNowD - iBirD
            iMonth = iNowM - iBirM
            iAgeY = iNowY - iBirY


            ' The name is HTML-encoded because the label writes its text as raw markup, and each
            ' number is padded to two digits.
            sAge = "<b>" & System.Web.HttpUtility.HtmlEncode(Name) & "</b> your age is " & _
            "<b>" & Format(iAgeY, "00") & "</b> year(s), <b>" & _
            Format(iMonth, "00") & "</b> month(s) and <b>" & _
            Format(iDay, "00") & "</b> day(s)"
        Else


            ' Any text that IsDate rejects, including an empty box, produces this message.
            sAge = "<font color=red>" & "Incorrect Date." & "</font>"
        End If

        Return sAge

    End Function
End Class
