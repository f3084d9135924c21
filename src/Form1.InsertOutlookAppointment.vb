' Copies one Google Calendar event into the Outlook calendar folder chosen in ComboBox4 and saves
' it there as an appointment. InsertOEntry resolves the MAPI namespace and caches the target
' folder in mf. It then fills the new item field by field: subject, the Google Id under the user
' property Lid, all-day or timed dates with time zones mapped through IanatoWindows and tzs1, busy
' status, location, a pattern built from the first recurrence rule, body, one popup reminder and,
' unless CheckBox18 is ticked, attendees. A saved item adds one to cnte_ok, and a time zone with
' no mapping sets except to 1 and leaves without saving. Other failures go to the event error log,
' with extra detail for a few known Outlook messages.
Imports Google.Apis.Calendar.v3.Data
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Private ofid As String()
    ''' <summary>
    ''' Late-bound Outlook application object, so calls through it resolve at run time. It supplies
    ''' the MAPI namespace when ReinitializeCheckOutlook returns Nothing.
    ''' </summary>
    Private app1 As Object
    ''' <summary>
    ''' Target calendar folder, kept across calls; nothing in this method clears it once it is set.
    ''' </summary>
    Private mf As Outlook.MAPIFolder

    ''' <summary>
    ''' Each call adds a new appointment and never updates an existing one, so calling it twice for
    ''' the same event gives two items carrying the same Lid value.
    ''' </summary>
    Public Sub InsertOEntry(gen As Google.Apis.Calendar.v3.Data.Event)
        Dim appt As AppointmentItem = Nothing

        Dim d1 As Date
        Dim d2 As Date

        Try
            ' ReinitializeCheckOutlook is the first source of the namespace; app1 is only asked
            ' when it returns Nothing.
            ns = ReinitializeCheckOutlook()
            Try
                If ns Is Nothing Then
                    ns = app1.GetNamespace("MAPI")
                End If
                ' mf is resolved once and then reused, so a later change of ComboBox4 does not
                ' move events to another folder. ofid must line up index for index with the
                ' ComboBox4 items. If the lookup fails here, the error is logged, mf stays Nothing
                ' and the Items.Add call below fails into the outer NullReferenceException handler.
                If mf Is Nothing Then
                    mf = ns.GetFolderFromID(ofid(ComboBox4.SelectedIndex))
                End If
            Catch ecexc As NullReferenceException
                ' Lookup errors are only logged, and the method carries on with whatever ns and mf
                ' hold.
                WriteEventErrorLog("Outlook Calendar Error.." & ecexc.Message)
            Catch exc As SystemException
                WriteEventErrorLog("Outlook Calendar Error.." & exc.Message)
            End Try

            appt = app1.CreateItem(OlItemType.olAppointmentItem)
            ' Adding through mf.Items places the appointment in the selected folder rather than in
            ' the default calendar.
            appt = mf.Items.Add()

            If gen.Summary IsNot Nothing Then
                appt.Subject = gen.Summary
            End If


            If gen.Summary = "tamil new year" Then
            End If


            Dim oUserProperty As UserProperty
            ' Stores the Google event Id as a text property named Lid; the False argument keeps it
            ' out of the folder's field list.
            oUserProperty = appt.UserProperties.Add("Lid", OlUserPropertyType.olText, False, 1)
            oUserProperty.Value = gen.Id


            'dates handling
            If gen.Start.[Date] IsNot Nothing Then
                ' All-day events arrive as plain dates. Google's end date is exclusive, so an end
                ' on the same day as the start gives a DateDiff of 0 and is pushed to the next
                ' day, giving Outlook a span of at least one day.
                appt.Start = gen.Start.[Date]
                Dim startDate As Date = gen.Start.Date
                Dim endDate As Date = gen.End.Date
                If DateDiff(DateInterval.Day, startDate, endDate) < 1 Then
                    endDate = DateAdd(DateInterval.Day, 1, startDate)
                End If
                appt.End = endDate
                appt.AllDayEvent = True
            End If
            ' Timed values are only applied when the start carries a DateTime, and the end is read
            ' inside this block. An end DateTime paired with a date-only start is therefore
            ' ignored.
            If gen.Start.DateTime IsNot Nothing Then
                If gen.Start.TimeZone IsNot Nothing Then
                    If IanatoWindows(gen.Start.TimeZone, gen.Summary) Is Nothing Then
                        except = 1
                        ' Exit Try skips everything below, including Save and the cnte_ok count,
                        ' so no appointment is stored for this event and except is left at 1.
                        Exit Try
                    Else
                        If gen.Start.TimeZone IsNot Nothing Then
                            If IanatoWindows(gen.Start.TimeZone, gen.Summary) Is Nothing Then
                                except = 1
                                Exit Try
                            Else
                                ' The value from tzs1 for the mapped name becomes the start time
                                ' zone, and it is set before the start time is written.
                                appt.StartTimeZone = tzs1(IanatoWindows(gen.Start.TimeZone, gen.Summary))
                            End If
                        End If
                        Dim ds1 As Date = gen.Start.DateTime
                        appt.Start = ds1
                    End If
                Else
                    ' With no time zone, the DateTime is assigned unchanged.
                    appt.Start = gen.Start.DateTime

                End If

                If gen.End.DateTime IsNot Nothing Then
                    If gen.End.TimeZone IsNot Nothing Then
                        If gen.End.TimeZone IsNot Nothing Then
                            If IanatoWindows(gen.End.TimeZone, gen.Summary) Is Nothing Then
                                except = 1
                                Exit Try
                            Else
                                appt.EndTimeZone = tzs1(IanatoWindows(gen.End.TimeZone, gen.Summary))
                            End If
                        End If
                        If IanatoWindows(gen.End.TimeZone, gen.Summary) Is Nothing Then
                            except = 1
                            Exit Try
                        Else
                            Dim ds1 As Date = gen.End.DateTime
                            appt.End = ds1
                        End If
                    Else
                        appt.End = gen.End.DateTime
                    End If

                    ' Cleared explicitly because the all-day branch above may already have set it
                    ' when both Date and DateTime are present.
                    appt.AllDayEvent = False
                End If
            End If

            d1 = appt.Start
            d2 = appt.End

            ' Google marks free time as transparent; anything else, including no value, becomes
            ' busy.
            If gen.Transparency = "transparent" Then
                appt.BusyStatus = OlBusyStatus.olFree
            Else
                appt.BusyStatus = OlBusyStatus.olBusy
            End If

            appt.Location = gen.Location


            ' Only the first recurrence rule is read, so any further rules or exception entries in
            ' the list are ignored.
            If gen.Recurrence IsNot Nothing Then
                Dim userpat As Outlook.RecurrencePattern
                userpat = appt.GetRecurrencePattern()

                If GetRecurrenceFreq(gen.Recurrence(0)).Contains("DAILY") Then
                    userpat.RecurrenceType = OlRecurrenceType.olRecursDaily

                    ' Interval, count and until are each applied only when the helper returns a
                    ' value, so Outlook keeps its own values otherwise. Each helper is called a
                    ' second time to fetch the value.
                    If GetRecurrenceInterval(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Interval = GetRecurrenceInterval(gen.Recurrence(0))
                    End If
                    If GetRecurrenceCount(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Occurrences = GetRecurrenceCount(gen.Recurrence(0))
                    End If
                    If GetRecurrenceUntil(gen.Recurrence(0)) <> Nothing Then
                        userpat.PatternEndDate = GetRecurrenceUntil(gen.Recurrence(0))
                    End If

                ElseIf GetRecurrenceFreq(gen.Recurrence(0)).Contains("WEEKLY") Then 'weekly
                    userpat.RecurrenceType = OlRecurrenceType.olRecursWeekly

                    If GetRecurrenceInterval(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Interval = GetRecurrenceInterval(gen.Recurrence(0))
                    End If
                    If GetRecurrenceCount(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Occurrences = GetRecurrenceCount(gen.Recurrence(0))
                    End If

                    ' A day mask that Outlook rejects is swallowed, and the weekly pattern goes on
                    ' without the parsed days.
                    Try
                        userpat.DayOfWeekMask = GetRecurrenceDOW(gen.Recurrence(0))
                    Catch exc As SystemException
                    End Try
                    If GetRecurrenceUntil(gen.Recurrence(0)) <> Nothing Then
                        userpat.PatternEndDate = GetRecurrenceUntil(gen.Recurrence(0))
                    End If

                ElseIf GetRecurrenceFreq(gen.Recurrence(0)).Contains("MONTHLY") Then
                    ' BYMONTHDAY is matched case-sensitively, while BYDAY below is matched after
                    ' upper-casing the rule.
                    If gen.Recurrence(0).Contains("BYMONTHDAY") Then
                        userpat.RecurrenceType = OlRecurrenceType.olRecursMonthly
                        userpat.DayOfMonth = GetRecurrenceDOM(gen.Recurrence(0))
                    Else
                        If gen.Recurrence(0).ToUpper().Contains("BYDAY=") Then

                            ' Rules with BYDAY become the nth weekday of the month. The day mask
                            ' and the instance from GetRecurrenceDOW2 are each applied only when
                            ' they are not zero.
                            userpat.RecurrenceType = OlRecurrenceType.olRecursMonthNth
                            Try
                                If GetRecurrenceDOW(gen.Recurrence(0)) <> 0 Then
                                    userpat.DayOfWeekMask = GetRecurrenceDOW(gen.Recurrence(0))
                                End If
                            Catch exc As SystemException
                            End Try
                            If GetRecurrenceDOW2(gen.Recurrence(0)) <> 0 Then
                                userpat.Instance = GetRecurrenceDOW2(gen.Recurrence(0))
                            End If
                        Else
                            ' A monthly rule with neither part keeps the plain monthly type with
                            ' Outlook's own day settings.
                            userpat.RecurrenceType = OlRecurrenceType.olRecursMonthly

                        End If

                    End If


                    If GetRecurrenceInterval(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Interval = GetRecurrenceInterval(gen.Recurrence(0))
                    End If
                    If GetRecurrenceCount(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Occurrences = GetRecurrenceCount(gen.Recurrence(0))
                    End If
                    If GetRecurrenceUntil(gen.Recurrence(0)) <> Nothing Then
                        userpat.PatternEndDate = GetRecurrenceUntil(gen.Recurrence(0))

                    End If

                ElseIf GetRecurrenceFreq(gen.Recurrence(0)).Contains("YEARLY") Then  'yearly
                    ' Yearly rules take their day and month from the start helpers, and no
                    ' interval is applied here.
                    userpat.RecurrenceType = OlRecurrenceType.olRecursYearly

                    If GetRecurrenceStartDate(gen.Recurrence(0)) <> Nothing Then
                        userpat.DayOfMonth = GetRecurrenceStartDate(gen.Recurrence(0))
                    End If

                    If GetRecurrenceStartMonth(gen.Recurrence(0)) <> Nothing Then
                        userpat.MonthOfYear = GetRecurrenceStartMonth(gen.Recurrence(0))
                    End If

                    If GetRecurrenceCount(gen.Recurrence(0)) IsNot Nothing Then
                        userpat.Occurrences = GetRecurrenceCount(gen.Recurrence(0))
                    End If
                    If GetRecurrenceUntil(gen.Recurrence(0)) <> Nothing Then
                        userpat.PatternEndDate = GetRecurrenceUntil(gen.Recurrence(0))
                    End If

                ElseIf GetRecurrenceFreq(gen.Recurrence(0)).Contains("NO FREQ") Then   ' non recurring
                    ' In the NO FREQ case the rule text supplies the start and end, overriding the
                    ' dates set above.
                    If GetRecurrenceStart(gen.Recurrence(0)) <> Nothing Then
                        appt.Start = GetRecurrenceStart(gen.Recurrence(0))
                    End If

                    If GetRecurrenceEnd(gen.Recurrence(0)) <> Nothing Then
                        appt.End = GetRecurrenceEnd(gen.Recurrence(0))
                    End If
                End If
            End If

            If gen.Description IsNot Nothing Then
                appt.Body = gen.Description
            End If

            ' Reminders stay off unless a popup override exists; the first popup wins and email
            ' overrides are ignored. An event that uses Google's default reminders has no
            ' overrides and so gets no reminder.
            appt.ReminderSet = False

            If gen.Reminders IsNot Nothing Then
                If gen.Reminders.Overrides IsNot Nothing Then
                    For Each er As EventReminder In gen.Reminders.Overrides
                        If er.Method = "popup" Then
                            appt.ReminderSet = True
                            appt.ReminderMinutesBeforeStart = er.Minutes
                            Exit For
                        End If
                    Next
                End If
            End If

            'Attendee if not disabled
            If CheckBox18.Checked = False Then
                ' Each attendee email is added as a recipient as given, without resolving it
                ' against an address book.
                If gen.Attendees IsNot Nothing Then
                    For Each ea As EventAttendee In gen.Attendees
                        appt.Recipients.Add(ea.Email)
                    Next
                End If
            End If

            ' Save stores the item in mf without sending it to the recipients.
            appt.Save()

            ' Counts saved appointments only, because the early exits never reach this line.
            cnte_ok += 1

            Trace.WriteLine(" inserted  in Outlook Event" & gen.Summary)
        Catch ex As NullReferenceException
            WriteEventErrorLog("Error Synchronizing  Event : " & ex.Message)
        Catch exp As System.Runtime.InteropServices.COMException
            ' COMException derives from SystemException, so this handler has to stay above the
            ' SystemException one to be reached at all.
            WriteEventErrorLog("Error Synchronizing Event : " & exp.Message)
            ' These are Outlook's own English error texts, compared in lower case. Matching ones
            ' get the Google and Outlook start values logged to show the conflicting dates.
            If exp.Message.ToLower().Contains("the end date you entered occurs before the start date") Then
                If gen.Start.[Date] IsNot Nothing Then
                    WriteEventErrorLog("GmailStartDate : " & gen.Start.[Date])
                End If
                If gen.Start.DateTime IsNot Nothing Then
                    WriteEventErrorLog("GmailStartDate : " & gen.Start.DateTime)
                End If
                WriteEventErrorLog("OutlookStartDate : " & appt.Start.ToString)
            End If

            If exp.Message.ToLower().Contains("the recurrence pattern is not valid") Then
                WriteEventErrorLog("Recurrence : " & gen.Recurrence(0))
            End If
        Catch exc As SystemException
            WriteEventErrorLog("Error Synchronizing Event : " & exc.Message)
            ' For an unknown time zone, the name IanatoWindows produced for the start zone is
            ' logged.
            If exc.Message.ToLower().Contains("unknown time zone") Then
                WriteEventErrorLog(IanatoWindows(gen.Start.TimeZone, gen.Summary))
            End If

            If exc.Message.ToLower().Contains("the end date you entered occurs before the start date") Then
                If gen.Start.[Date] IsNot Nothing Then
                    WriteEventErrorLog("GmailStartDate : " & gen.Start.[Date])
                End If
                If gen.Start.DateTime IsNot Nothing Then
                    WriteEventErrorLog("GmailStartDate : " & gen.Start.DateTime)
                End If
                WriteEventErrorLog("OutlookStartDate : " & appt.Start.ToString)
            End If

            If exc.Message.ToLower().Contains("the recurrence pattern is not valid") Then
                WriteEventErrorLog("Recurrence : " & gen.Recurrence(0))
            End If
        End Try

    End Sub
End Class
