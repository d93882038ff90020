' Fills in one weekday's column of a weekly hours summary. The day is found by matching the text
' of a day-name label, and that day's required-hours label is set. Efficiency and remaining hours
' are then derived from the required and entered values. Both values carry a black anchor and font
' wrapper, sometimes bold, which is stripped before the numbers are parsed. Efficiency is entered
' divided by required as a percentage. Remaining is required minus entered: brown when hours are
' still owed, green in parentheses when exceeded. Each of the seven Select Case branches repeats
' the same steps against that day's own controls.
Imports System.Web.UI.WebControls

Partial Public Class Time1
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The result depends on pDay and pReqValue. pDay must equal a day label's text in upper case,
    ''' for example "MONDAY", or no control is touched.
    ''' </summary>
    Private Sub fp_FillLabelData(ByVal pDay As String, ByVal pReqValue As String, ByVal pRemValue As String, ByVal pEff As String)

        ' The array runs Sunday through Saturday, and the IDs of these labels are the keys the
        ' Select Case below matches on.
        Dim objLabelArr() As Label = {lblSunday, lblMonday, lblTuesday, lblWednesday, lblThursday, lblFriday, lblSaturday}
        Dim strLabel As String

        Dim str_Rem_Val, str_Req_Val As String

        For Each myLabel As Label In objLabelArr
            ' Only the label text is upper-cased, so pDay must already be upper case. The first
            ' matching label wins.
            If myLabel.Text.ToUpper = pDay Then
                strLabel = myLabel.ID
                Exit For
            End If

        Next

        ' If no label matched, strLabel is still Nothing, no branch runs, and every day control
        ' keeps its current text.
        Select Case strLabel
            Case "lblSunday"
                ' The value is written before it is read back, so the stripping below works on the
                ' new required value rather than on what the page held.
                Hrs_Req_SUN.Text = pReqValue

                ' The bold and plain wrappers differ, so the presence of <b> decides which pair of
                ' tags to remove. After removal the text is expected to be a bare number or "-".
                If Hrs_Req_SUN.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_SUN.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_SUN.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                ' Entered hours are read from the label as it already stands; this method never
                ' writes Hrs_Entered_SUN.
                If Hrs_Entered_SUN.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_SUN.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_SUN.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                ' A "-" on either side, or a required value of exactly "0", skips the arithmetic
                ' and so keeps the division below from running on those inputs. Any other text
                ' that is not numeric after stripping makes CDbl throw.
                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then


                    ' Example: entered 6 and required 8 give 75, shown as "75%". The 0.## format
                    ' keeps up to two decimals and drops trailing zeros, so entered 2 and required
                    ' 3 show "66.67%".
                    Slip_Eff_SUN.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    ' The difference is required minus entered. Required 8 and entered 6.5 give
                    ' 1.5, shown bold brown. Required 8 and entered 10 give -2, shown bold green
                    ' as "(2)" once the minus sign is removed. Equal values show "-". IIf
                    ' evaluates both branches every time, which only costs building an unused
                    ' string here.
                    Hrs_Rem_SUN.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    ' With no usable numbers, efficiency is fixed at zero and remaining mirrors
                    ' the required text, including its markup.
                    Slip_Eff_SUN.Text = "0.00%"
                    Hrs_Rem_SUN.Text = Hrs_Req_SUN.Text
                End If
            Case "lblMonday"
                ' Monday repeats the Sunday steps, using the MON required, entered, efficiency and
                ' remaining controls.
                Hrs_Req_MON.Text = pReqValue

                If Hrs_Req_MON.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_MON.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_MON.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                If Hrs_Entered_MON.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_MON.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_MON.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then


                    Slip_Eff_MON.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    Hrs_Rem_MON.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    Slip_Eff_MON.Text = "0.00%"
                    Hrs_Rem_MON.Text = Hrs_Req_MON.Text
                End If
            Case "lblTuesday"
                ' Tuesday repeats the Sunday steps against the TUE controls.
                Hrs_Req_TUE.Text = pReqValue

                If Hrs_Req_TUE.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_TUE.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_TUE.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                If Hrs_Entered_TUE.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_TUE.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_TUE.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then


                    Slip_Eff_TUE.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    Hrs_Rem_TUE.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    Slip_Eff_TUE.Text = "0.00%"
                    Hrs_Rem_TUE.Text = Hrs_Req_TUE.Text
                End If

            Case "lblWednesday"
                ' Wednesday follows the same steps with the WED controls, except that its
                ' efficiency label is named Slip_Eff_Wed.
                Hrs_Req_WED.Text = pReqValue

                If Hrs_Req_WED.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_WED.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_WED.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                If Hrs_Entered_WED.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_WED.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_WED.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then
                    Slip_Eff_Wed.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    Hrs_Rem_WED.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    Slip_Eff_Wed.Text = "0.00%"
                    Hrs_Rem_WED.Text = Hrs_Req_WED.Text
                End If
            Case "lblThursday"

                ' Thursday repeats the Sunday steps against the THU controls.
                Hrs_Req_THU.Text = pReqValue

                If Hrs_Req_THU.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_THU.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_THU.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                If Hrs_Entered_THU.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_THU.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_THU.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then

                    Slip_Eff_THU.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    Hrs_Rem_THU.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    Slip_Eff_THU.Text = "0.00%"
                    Hrs_Rem_THU.Text = Hrs_Req_THU.Text
                End If


            Case "lblFriday"
                ' Friday repeats the Sunday steps against the FRI controls.
                Hrs_Req_FRI.Text = pReqValue

                If Hrs_Req_FRI.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_FRI.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_FRI.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                If Hrs_Entered_FRI.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_FRI.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_FRI.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then

                    Slip_Eff_FRI.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    Hrs_Rem_FRI.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    Slip_Eff_FRI.Text = "0.00%"
                    Hrs_Rem_FRI.Text = Hrs_Req_FRI.Text
                End If
            Case "lblSaturday"
                ' Saturday, the last label in the search array, repeats the Sunday steps against
                ' the SAT controls.
                Hrs_Req_SAT.Text = pReqValue

                If Hrs_Req_SAT.Text.Contains("<b>") Then
                    str_Req_Val = Hrs_Req_SAT.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")
                Else
                    str_Req_Val = Hrs_Req_SAT.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If


                If Hrs_Entered_SAT.Text.Contains("<b>") Then
                    str_Rem_Val = Hrs_Entered_SAT.Text.Replace("<a href'><b><Font Color='Black'>", "").Replace("</Font></b></a>", "")

                Else
                    str_Rem_Val = Hrs_Entered_SAT.Text.Replace("<a href'><Font Color='Black'>", "").Replace("</Font></a>", "")
                End If

                If Not (str_Rem_Val = "-" Or str_Req_Val = "-" Or str_Req_Val = "0") Then
                    Slip_Eff_SAT.Text = String.Format("{0:0.##}", CDbl(str_Rem_Val) / CDbl(str_Req_Val) * 100) & "%"
                    Hrs_Rem_SAT.Text = IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) <> 0, IIf(CDbl(str_Req_Val) - CDbl(str_Rem_Val) > 0, "<a href'><b><Font Color='Brown'>" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)) & "</Font></b></a>", "<a href'><b><Font Color='Green'>(" & String.Format("{0:0.##}", CDbl(str_Req_Val) - CDbl(str_Rem_Val)).ToString.Replace("-", "") & ")</Font></b></a>"), "-")
                Else
                    Slip_Eff_SAT.Text = "0.00%"
                    Hrs_Rem_SAT.Text = Hrs_Req_SAT.Text
                End If
        End Select
    End Sub

End Class
