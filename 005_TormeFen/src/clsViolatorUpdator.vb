' Keeps a local XML copy of a URI list, the file urilist.dst beside the executable, in step with a
' web service, using a registry date to decide when to fetch. The service is only called when the
' stored date differs from today's short date. Otherwise the file is simply read back. Both
' updateURIListThread and getURIList request changes since the stored date, merge them into the
' file by ID with column D as a delete flag, and fall back to the existing file or Nothing on
' failure. The first reports through the constructor's callback, while the second returns its
' result. showSpamAlert shows a dialog with the count in mintMessagesFound.
Imports System.Data.SqlTypes
Imports System.Threading
Imports System.Windows.Forms
Imports System.Data
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports Microsoft.VisualBasic
Imports TormeFen.modFunctions
Public Class clsViolatorUpdator
    ''' <summary>
    ''' Nothing in this class assigns this count; showSpamAlert is its only reader here.
    ''' </summary>
    Public mintMessagesFound As Integer
    Private CallBackMethod As CallBack
    ''' <summary>
    ''' Receives the URI DataSet, or Nothing when both the service call and the local file fail.
    ''' </summary>
    Public Delegate Sub CallBack(ByVal dstViolators As DataSet)

    Public Sub New(ByVal cb As clsViolatorUpdator.CallBack)
        CallBackMethod = cb
    End Sub

    ''' <summary>
    ''' Does the same work as getURIList but reports through CallBackMethod, and its parameterless
    ''' signature fits a ThreadStart.
    ''' </summary>
    Sub updateURIListThread()
        Dim dstURIList As New DataSet
        Dim dstURI As New dstURI
        Dim objOptOutNotifier As OptOutServices.OptOutNotifier

        Try

            ' Both sides are short-date strings in the current culture, so a match means a fetch
            ' already happened today and only the file is read.
            If getRegSetting("URIUpdateDate") <> DateTime.Now.ToShortDateString Then

                DebugWriter("updateURIListThread", "Updating with new data")
                objOptOutNotifier = New OptOutServices.OptOutNotifier
                Dim datUpdateDate As DateTime

                ' An empty date means no recorded update, so any leftover file is deleted and the
                ' request starts from a fixed early date; with no file left, the service result
                ' later becomes the whole file.
                If getRegSetting("URIUpdateDate") = "" Then
                    DebugWriter("updateURIListThread", "Never Updated")

                    datUpdateDate = CDate("1/1/00")
                    If IO.File.Exists(getExePath() & "urilist.dst") Then
                        DebugWriter("updateURIListThread", "Deleting Old File")
                        Kill(getExePath() & "urilist.dst")
                    End If
                Else

                    ' A date is recorded but there is nothing to merge into, so the request again
                    ' starts from the early date.
                    If Not IO.File.Exists(getExePath() & "urilist.dst") Then
                        datUpdateDate = CDate("1/1/00")
                        DebugWriter("updateURIListThread", "File Does not exist")

                    Else

                        ' Normal case: only changes since the last recorded update are requested.
                        datUpdateDate = CDate(getRegSetting("URIUpdateDate"))
                    End If
                End If

                DebugWriter("updateURIListThread", "Calling Service to get data")
                dstURIList = objOptOutNotifier.getURIListByDate(datUpdateDate)
                DebugWriter("updateURIListThread", "Service Call Complete")

                If IO.File.Exists(getExePath() & "urilist.dst") Then
                    DebugWriter("updateURIListThread", "Loading Existing Data")
                    dstURI.ReadXml(getExePath() & "urilist.dst")
                    Dim tbl As DataTable = dstURI.Tables(0)
                    Dim rowSingle, row As DataRow
                    Dim dvTemp As DataView


                    ' Each incoming row is looked up by ID. For example, if ID 7 exists and
                    ' arrives with D=1, it is deleted, and with D=0 its URI is overwritten. A new
                    ' ID 8 with D=0 is appended, and with D=1 it is ignored. A view count other
                    ' than 1, such as a duplicated ID, falls to the insert branch.
                    For Each rowSingle In dstURIList.Tables(0).Rows
                        dvTemp = tbl.DefaultView
                        ' The filter is built by concatenating the value, so it relies on ID being
                        ' numeric.
                        dvTemp.RowFilter = "ID=" & rowSingle("ID")

                        If dvTemp.Count = 1 Then    'We already have that URI in our table, delete it or updateit

                            If rowSingle("D") = 1 Then
                                dvTemp.Delete(0)

                            Else
                                dvTemp.Item(0).Item("URI") = rowSingle("URI")
                            End If


                        ElseIf rowSingle("D") = 0 Then
                            row = tbl.NewRow()
                            row("ID") = rowSingle("ID")
                            row("URI") = rowSingle("URI")
                            row("D") = 0
                            tbl.Rows.Add(row)

                        End If

                    Next

                    DebugWriter("updateURIListThread", "Deleting Old File after update")
                    ' If an exception hits between this delete and the write, the file is gone and
                    ' the catch block clears the date, forcing a full fetch next time.
                    Kill(getExePath() & "urilist.dst")
                    DebugWriter("updateURIListThread", "Writing New File")
                    dstURI.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("updateURIListThread", "Update Complete")
                    ' The callback gets the existing rows merged with the changes, not just the
                    ' service delta.
                    CallBackMethod.Invoke(dstURI)
                Else
                    'No File, Create one.
                    DebugWriter("updateURIList", "No old file - using new data pull")

                    ' The raw service result becomes the baseline file for later merges.
                    dstURIList.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("updateURIListThread", "Wrote file")
                    CallBackMethod.Invoke(dstURIList)

                End If
            Else
                ' This path assumes the file exists. If it is missing, ReadXml throws and the
                ' catch block clears the date and passes Nothing.
                DebugWriter("updateURIList", "Reading existing file")
                dstURI.ReadXml(getExePath() & "urilist.dst")
                DebugWriter("updateURIListThread", "File read complete")
                CallBackMethod.Invoke(dstURI)
            End If

            ' The date is recorded only when no exception occurred, so a failed run retries on the
            ' next call.
            saveRegSetting("URIUpdateDate", DateTime.Now.ToShortDateString)

        Catch ts As ThreadAbortException
            DebugWriter("Error Cleanser_updateURIListThread-Abort Exception", ts.ToString)
            Debug.WriteLine("Abort getting URI List")

        Catch ex As Exception
            DebugWriter("Error Cleanser_updateURIListThread", ex.ToString)

            ' Any other failure falls back to the last good file when one exists.
            If IO.File.Exists(getExePath() & "urilist.dst") Then
                dstURI.ReadXml(getExePath() & "urilist.dst")
                CallBackMethod.Invoke(dstURI)
            Else
                ' Clearing the date makes the next run treat the list as never updated.
                saveRegSetting("URIUpdateDate", "")
                CallBackMethod.Invoke(Nothing)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' A synchronous twin of updateURIListThread that returns the DataSet and saves the date before
    ''' each successful Return. It has no separate abort handler.
    ''' </summary>
    Function getURIList() As DataSet
        Dim dstURIList As New DataSet
        Dim dstURI As New dstURI
        Try

            ' Same once-per-day string comparison as in updateURIListThread.
            If getRegSetting("URIUpdateDate") <> DateTime.Now.ToShortDateString Then

                DebugWriter("updateURIList", "Updating with new data")
                Dim objOptOutNotifier As New OptOutServices.OptOutNotifier
                Dim datUpdateDate As DateTime

                ' Same start-date rules: the early date is used when no date is stored or the file
                ' is missing.
                If getRegSetting("URIUpdateDate") = "" Then
                    DebugWriter("updateURIList", "Never Updated")

                    datUpdateDate = CDate("1/1/00")
                    If IO.File.Exists(getExePath() & "urilist.dst") Then
                        DebugWriter("updateURIList", "Deleting Old File")
                        Kill(getExePath() & "urilist.dst")
                    End If
                Else

                    If Not IO.File.Exists(getExePath() & "urilist.dst") Then
                        datUpdateDate = CDate("1/1/00")
                        DebugWriter("updateURIList", "File Does not exist")

                    Else
                        datUpdateDate = CDate(getRegSetting("URIUpdateDate"))

                    End If

                End If

                DebugWriter("getURIList", "Calling Service to get data")
                dstURIList = objOptOutNotifier.getURIListByDate(datUpdateDate)
                DebugWriter("getURIList", "Service Call Complete")

                If IO.File.Exists(getExePath() & "urilist.dst") Then
                    DebugWriter("updateURIList", "Loading Existing Data")
                    dstURI.ReadXml(getExePath() & "urilist.dst")
                    Dim tbl As DataTable = dstURI.Tables(0)
                    Dim rowSingle, row As DataRow
                    Dim dvTemp As DataView


                    ' Same merge rules: D=1 removes a matching ID, D=0 updates or appends it.
                    For Each rowSingle In dstURIList.Tables(0).Rows
                        dvTemp = tbl.DefaultView
                        dvTemp.RowFilter = "ID=" & rowSingle("ID")

                        If dvTemp.Count = 1 Then    'We already have that URI in our table, delete it or updateit

                            If rowSingle("D") = 1 Then
                                dvTemp.Delete(0)

                            Else
                                dvTemp.Item(0).Item("URI") = rowSingle("URI")
                            End If


                        ElseIf rowSingle("D") = 0 Then
                            row = tbl.NewRow()
                            row("ID") = rowSingle("ID")
                            row("URI") = rowSingle("URI")
                            row("D") = 0
                            tbl.Rows.Add(row)

                        End If

                    Next

                    DebugWriter("updateURIList", "Deleting Old File after update")
                    Kill(getExePath() & "urilist.dst")
                    DebugWriter("updateURIList", "Writing New File")
                    dstURI.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("getURIList", "Update Complete")
                    ' The date is saved only after the merged file is written.
                    saveRegSetting("URIUpdateDate", DateTime.Now.ToShortDateString)
                    Return dstURI
                Else
                    'No File, Create one.
                    DebugWriter("updateURIList", "No old file - using new data pull")

                    dstURIList.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("getURIList", "Wrote file")
                    saveRegSetting("URIUpdateDate", DateTime.Now.ToShortDateString)
                    Return dstURIList

                End If
            Else
                DebugWriter("getURIList", "Reading existing file")
                ' If today's date is stored but the file is gone, this throws and the catch block
                ' returns Nothing after clearing the date.
                dstURI.ReadXml(getExePath() & "urilist.dst")
                DebugWriter("updateURIList", "File read complete")
                saveRegSetting("URIUpdateDate", DateTime.Now.ToShortDateString)
                Return dstURI
            End If


        Catch ex As Exception
            Debug.WriteLine("Error Cleanser_GetURIListThread:" & ex.ToString)
            DebugWriter("Error Cleanser_GetURIListThread", ex.ToString)

            ' The fallback returns the last saved file, which may be older than the stored date
            ' implies.
            If IO.File.Exists(getExePath() & "urilist.dst") Then
                dstURI.ReadXml(getExePath() & "urilist.dst")
                Return dstURI
            Else
                saveRegSetting("URIUpdateDate", "")
                Return Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Shows a modal dialog, blocking the caller until it is closed. For example, a count of 3
    ''' gives a line feed followed by "3 Spam Found".
    ''' </summary>
    Sub showSpamAlert()
        Dim frmAlert As New frmShowAlert
        Try
            frmAlert.objAlert.Message = vbLf & CStr(mintMessagesFound) & " Spam Found"
            frmAlert.ShowDialog()
            frmAlert.Dispose()
            frmAlert = Nothing

        Catch ex As Exception
            ' On failure the form is released without Dispose.
            frmAlert = Nothing
            Debug.WriteLine("Error clsViolatorUpdator_ShowSpamAlert :" & ex.ToString)
            DebugWriter("Error clsViolatorUpdator_ShowSpamAlert", ex.ToString)
        End Try
    End Sub


End Class
