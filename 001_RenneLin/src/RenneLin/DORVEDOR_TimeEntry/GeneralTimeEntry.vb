Imports System
Imports System.Linq
Imports System.Text
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Data.Sql
Imports System.Web
Imports Microsoft.VisualBasic
Namespace RenneLin.DORVEDOR_TimeEntry


Public Class GeneralTimeEntry
    ''' <summary>
    ''' This is kept per thread, so a constructor call replaces the connection only for callers on
    ''' the same thread. An
    ''' instance must be created before ReqFieldValidator runs.
    ''' </summary>
    <ThreadStatic()> Shared _connection As OleDbConnection = Nothing

    Public Sub New(connection As OleDbConnection)
        _connection = connection
    End Sub

#Region "Functions"


    ''' <summary>
    ''' Whole hours are kept and only the fraction is raised to the next increment. For 2.3 hours at
    ''' 0.25, the fraction 0.3 becomes 0.5, giving 2.5.
    ''' </summary>
    Public Shared Function RedoHours(ByVal hours As Double, ByVal fdbl_TimeIncr As Decimal) As Decimal
        ' Redo the Hours based on factors (1/4's) 
        On Error Resume Next
        Dim NewAdjHrly As Decimal
        Dim OR1, OR2, Or3 As Double
        RedoHours = hours

        Dim ldec_TotHrs As Decimal

        ' A zero increment returns the hours unchanged.
        If fdbl_TimeIncr = 0 Then
            ldec_TotHrs = hours
        Else
            ' Increments up to 0.017 hour, about one minute, only round the hours to two decimals.
            If fdbl_TimeIncr <= 0.017 Then
                ldec_TotHrs = FormatNumber(hours, 2)
            Else       ' If we have a time increment.
                ldec_TotHrs = Int(hours)    ' break out and add the hours up to time increment
                OR1 = hours - Int(hours)
                OR2 = OR1 Mod fdbl_TimeIncr
                Or3 = OR1 - OR2
                NewAdjHrly = Or3 / fdbl_TimeIncr
                ' A remainder of 0.0049 hour or less is dropped, so 2.254 at 0.25 stays 2.25.
                If OR2 > 0.0049 Then
                    NewAdjHrly = NewAdjHrly + 1        ' add 1 more increment if needed based on remainder
                End If
                OR1 = NewAdjHrly * fdbl_TimeIncr * 10000   ' *10000 to keep the int part around before rounding
                ' The increment total is rounded to two decimals. At 0.1667 with a fraction of
                ' 0.4, three increments give 0.5001, which becomes 0.50.
                OR1 = System.Convert.ToDecimal(Math.Round(OR1 / 10000, 2, MidpointRounding.AwayFromZero))
                ldec_TotHrs = ldec_TotHrs + OR1               ' add the increment to the total
            End If
        End If
        RedoHours = ldec_TotHrs


    End Function

    ''' <summary>
    ''' Converts "h:mm:ss AM/PM" to the minute value of the nearest slot. Hours are walked in the
    ''' order 12 AM, 1-11 AM, 12 PM, 1-11 PM, and each slot adds one step. With a step of 15,
    ''' "9:08:00 AM" gives 540 + 15 = 555. The result equals minutes since midnight only when the
    ''' step divides 60. If nothing matches, 0 is returned.
    ''' </summary>
    Public Shared Function GetTimeSlotValue(ByVal TTime As String, ByVal mintimeincr As String, ByVal SSTimeIncr As String) As Integer
        On Error Resume Next

        Dim atime As String
        Dim ampm As Integer
        Dim hr As Integer
        Dim min As Integer
        Dim tempminutes As Integer
        Dim i As Integer
        Dim incronmins As Integer
        Dim incronsecs As String

        Dim lint_OutTime As Integer
        tempminutes = 1
        atime = TTime
        Dim arrsplitTime As Array = atime.Split(":")
        ' The AM/PM marker is read from the third part after splitting on ":", so the seconds
        ' field must be present. Any text without "AM" counts as PM.
        If arrsplitTime(2).ToString.Contains("AM") Then
            ampm = 0
        Else
            ampm = 1
        End If
        hr = arrsplitTime(0)
        min = arrsplitTime(1)

        tempminutes = 0
        incronmins = 25
        incronsecs = "15"
        incronsecs = SSTimeIncr
        If incronsecs <> "0" And incronsecs.Trim <> "" Then
            incronsecs = incronsecs
        Else
            incronsecs = "15"

        End If

        incronmins = CInt(incronsecs)
        If incronmins < 1 Then incronmins = 15
        incronsecs = mintimeincr
        For i = 0 To 1    '0=AM, 1=PM
            For j = 12 To 12
                For k = 0 To 59 Step incronmins
                    Select Case i
                        Case 0
                            If hr = j And ampm = i Then
                                ' if hr = 9, etc and a match for time....
                                If min >= k And min <= k + incronmins Then
                                    '  incrementally step down .....the entered time falls here....go get right timeincr
                                    If min >= (((k + (k + incronmins)) / 2)) Then
                                        ' round top of this increment
                                        lint_OutTime = tempminutes + incronmins
                                    Else
                                        lint_OutTime = tempminutes
                                    End If
                                    GetTimeSlotValue = lint_OutTime

                                    Exit Function
                                End If

                            End If
                            tempminutes = tempminutes + incronmins
                        Case 1
                            If hr = j And ampm = i Then
                                ' if hr = 9, etc and a match for time....
                                If min >= k And min <= k + incronmins Then
                                    '  incrementally step down .....the entered time falls here....go get right timeincr
                                    If min >= (((k + (k + incronmins)) / 2)) Then
                                        ' round top of this increment
                                        lint_OutTime = tempminutes + incronmins
                                    Else
                                        lint_OutTime = tempminutes
                                    End If
                                    GetTimeSlotValue = lint_OutTime

                                    Exit Function
                                End If

                            End If
                            tempminutes = tempminutes + incronmins
                    End Select
                Next k
            Next j
            For j = 1 To 11
                For k = 0 To 59 Step incronmins
                    Select Case i
                        Case 0
                            If hr = j And ampm = i Then
                                ' if hr = 9, etc and a match for time....
                                If min >= k And min <= k + incronmins Then
                                    '  incrementally step down .....the entered time falls here....go get right timeincr
                                    If min >= (((k + (k + incronmins)) / 2)) Then
                                        ' round top of this increment
                                        lint_OutTime = tempminutes + incronmins
                                    Else
                                        lint_OutTime = tempminutes
                                    End If
                                    GetTimeSlotValue = lint_OutTime

                                    Exit Function
                                End If

                            End If
                            tempminutes = tempminutes + incronmins
                        Case 1
                            If hr = j And ampm = i Then
                                ' if hr = 9, etc and a match for time....
                                If min >= k And min <= k + incronmins Then
                                    '  incrementally step down .....the entered time falls here....go get right timeincr
                                    If min >= (((k + (k + incronmins)) / 2)) Then
                                        ' round top of this increment
                                        lint_OutTime = tempminutes + incronmins
                                    Else
                                        lint_OutTime = tempminutes
                                    End If
                                    GetTimeSlotValue = lint_OutTime

                                    Exit Function
                                End If

                            End If
                            tempminutes = tempminutes + incronmins
                    End Select
                Next k
            Next j
        Next i

        GetTimeSlotValue = lint_OutTime

    End Function

    Public Shared Function ReqFieldValidator(ByVal Proj As String, ByVal Act As String, ByVal Emp As String) As Boolean

        Dim recordCount As Object


        '____________  Validate that values entered in the text-box for project entry exist in the database

        recordCount = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PROJECT WHERE PROJECTID = '" & Replace(Proj, "'", "''") & "'", _connection)
        If recordCount = "" Or recordCount = 0 Then
            Return False
        End If

        '____________  Validate that values entered in the text-box for the employee entry exist in the database

        recordCount = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM EMPLOYEE WHERE EMPLOYEEID = '" & Replace(Emp, "'", "''") & "'", _connection)
        If recordCount = "" Or recordCount = 0 Then
            Return False
        End If

        '____________  Validate that values entered in the text-box for activity entry exist in the database

        recordCount = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ACTIVITY WHERE ACTIVITYID = '" & Replace(Act, "'", "''") & "'", _connection)
        If recordCount = "" Or recordCount = 0 Then
            Return False
        End If


        Return True

    End Function


    ''' <summary>
    ''' Converts minutes since midnight to "hh:mm AM/PM", for example 810 gives "01:30 PM" and 0
    ''' gives "12:00 AM". An hour past 23 returns an empty string.
    ''' </summary>
    Public Function ConvertToTimeFormat(ByVal TimeStr As Double) As String

        Dim hr, mn As Int16
        Dim hr1 As Int16
        Dim mn1 As Int16
        hr1 = CInt(TimeStr) \ 60
        mn1 = CInt(TimeStr - (hr1 * 60))

        hr = hr1
        mn = mn1

        If hr = 0 Then
            ConvertToTimeFormat = (Format(12, "00") & ":" & Format(mn, "00") & " AM")
        ElseIf hr = 12 Then
            ConvertToTimeFormat = (Format(12, "00") & ":" & Format(mn, "00") & " PM")
        ElseIf hr >= 1 And hr <= 11 Then
            ConvertToTimeFormat = (Format(hr, "00") & ":" & Format(mn, "00") & " AM")
        ElseIf hr > 12 And hr <= 23 Then
            ConvertToTimeFormat = (Format(hr - 12, "00") & ":" & Format(mn, "00") & " PM")
        Else
            ConvertToTimeFormat = String.Empty
        End If
    End Function


#End Region
End Class
End Namespace
