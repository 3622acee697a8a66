''' <summary>
''' Keeps a local XML copy of a URI list, urilist.dst beside the executable, in step with an opt-out
''' web service, and hands the list to the caller. updateURIList passes it to the CallBack given to
''' the constructor, and getURIList returns it. Both use the registry setting URIUpdateDate, the
''' last successful update as a short date string. When that date is today the file is only read.
''' Otherwise rows are fetched for the stored date, merged into the file by ID and D flag, and the
''' file is rewritten. On failure the file is reread, or the date is cleared so the next call starts
''' from the baseline date.
''' </summary>
Public Class clsViolatorUpdator
    ''' <summary>
    ''' Set once by the constructor; updateURIList hands its result to this delegate instead of
    ''' returning it.
    ''' </summary>
    Private CallBackMethod As CallBack
#Region "Public Methods"
    Public Sub New(ByVal cb As CallBack)
        Me.CallBackMethod = cb
    End Sub
    Public Sub updateURIList()
        Dim dstExisting As New DataSet
        Dim dstNew As New dstURI
        Dim dtExisting As DataTable
        Dim dvExisting As DataView
        Dim drNew As DataRow, drExisting As DataRow
        Dim dtLastUpdateDate As Date

        Try
            ' A plain string match against today's short date, so at most one service call per
            ' day. If the file was removed while the date says today, ReadXml throws, the catch
            ' finds no file, clears the date and reports Nothing.
            If getRegSetting("URIUpdateDate") = Now.ToShortDateString Then
                DebugWriter("updateURIList", "Reading existing file")
                dstNew.ReadXml(getExePath() & "urilist.dst")
                DebugWriter("updateURIList", "File read complete")
                Me.CallBackMethod(dstNew)
            Else
                DebugWriter("updateURIList", "Updating with new data")
                Dim reportingAgent As New OptOutServices.OptOutNotifier
                ' An empty date means no successful update yet, or a reset by the catch block.
                ' Deleting the file sends control to the no-file branch, so the service result is
                ' stored as-is.
                If getRegSetting("URIUpdateDate") = "" Then
                    DebugWriter("updateURIList", "Never Updated")
                    dtLastUpdateDate = CDate("1/1/00")
                    If System.IO.File.Exists(getExePath() & "urilist.dst") Then
                        DebugWriter("updateURIList", "Deleting Old File")
                        Kill(getExePath() & "urilist.dst")
                    End If
                Else
                    ' The date is known but the file is gone, so the baseline date is used instead
                    ' of the stored one.
                    If Not System.IO.File.Exists(getExePath() & "urilist.dst") Then
                        dtLastUpdateDate = CDate("1/1/00")
                        DebugWriter("updateURIList", "File Does not exist")
                    Else
                        ' CDate parses the short date string saved by saveRegSetting, so it relies
                        ' on the same date format as when it was written.
                        dtLastUpdateDate = CDate(getRegSetting("URIUpdateDate"))
                    End If
                End If
                DebugWriter("updateURIList", "Calling Service to get data")
                ' Despite its name, dstExisting holds the service result; dstNew below holds the
                ' file contents.
                dstExisting = reportingAgent.getURIListByDate(dtLastUpdateDate)
                DebugWriter("updateURIList", "Service Call Complete")

                If System.IO.File.Exists(getExePath() & "urilist.dst") Then
                    'import old dst file then kill the old one
                    '################Begin merge logic based on D
                    'Import old file into a temp dst
                    '       now loop through the new data and make applicable changes
                    '       when done merging ---kill the old file
                    '       write the file back out
                    '       notify the callback
                    DebugWriter("updateURIList", "Loading Existing Data")
                    dstNew.ReadXml(getExePath() & "urilist.dst")
                    dtExisting = dstNew.Tables(0)

                    ' Each service row is merged by ID. The D column decides the action: 1 removes
                    ' the row, 0 adds or updates it.
                    For Each drExisting In dstExisting.Tables(0).Rows

                        dvExisting = dtExisting.DefaultView
                        ' The filter is reset on the table's DefaultView for each row, so the view
                        ' holds only file rows with this ID.
                        dvExisting.RowFilter = "ID=" & drExisting.Item("ID")
                        ' Example: a file row with ID 7 and a service row with ID 7 and D=1
                        ' deletes it. The same service row with D=0 only overwrites its URI.
                        If dvExisting.Count = 1 Then
                            If drExisting.Item("D") = 1 Then
                                dvExisting.Delete(0)
                            Else
                                dvExisting.Item(0).Item("URI") = drExisting.Item("URI")
                            End If
                        Else
                            ' No single match, such as ID 9 absent from the file: with D=0 a new
                            ' row is added. With D=1 there is nothing to delete, so it is skipped.
                            If drExisting.Item("D") = 0 Then
                                drNew = dtExisting.NewRow
                                drNew.Item("ID") = drExisting.Item("ID")
                                drNew.Item("URI") = drExisting.Item("URI")
                                drNew.Item("D") = 0
                                dtExisting.Rows.Add(drNew)
                            End If
                        End If

                    Next
                    '################End merge logic based on D
                    DebugWriter("updateURIList", "Deleting Old File after update")
                    ' The old file is removed before writing. If WriteXml then fails, the catch
                    ' finds no file, clears the date and reports Nothing.
                    Kill(getExePath() & "urilist.dst")
                    DebugWriter("updateURIList", "Writing New File")
                    dstNew.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("updateURIList", "Update Complete")
                    Me.CallBackMethod(dstNew)
                Else
                    'write out the data
                    'notify the callback
                    DebugWriter("updateURIList", "No old file - using new data pull")
                    ' With no local file the service result is stored and reported unmerged.
                    dstExisting.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("updateURIList", "Wrote file")
                    Me.CallBackMethod(dstExisting)
                End If

            End If
            ' Reached only when the Try body completes, so a failed run leaves the old date and
            ' the next call tries again.
            saveRegSetting("URIUpdateDate", Now.ToShortDateString)
        Catch ex As Exception
            DebugWriter("Error Cleanser_updateURIList", ex.ToString)
            If System.IO.File.Exists(getExePath() & "urilist.dst") Then
                ' Emptied first, as a failed merge may have left the file's rows in it.
                dstNew.Clear()
                dstNew.ReadXml(getExePath() & "urilist.dst")
                Me.CallBackMethod(dstNew)
            Else
                ' Clearing the date makes the next call treat the list as never updated.
                saveRegSetting("URIUpdateDate", "")
                Me.CallBackMethod(Nothing)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Shows a modal form with a fixed message and blocks until it is closed. Any error is logged
    ''' and swallowed.
    ''' </summary>
    Public Sub showSpamAlert()
        Try
            Dim alert As New CDI.AlertPOP.PopupWindow
            Dim frmAlert As New frmShowAlert
            frmAlert.objAlert.Message = vbLf & "1 Spam Found"
            frmAlert.ShowDialog()
            frmAlert.Dispose()
            alert.Dispose()
            frmAlert = Nothing
        Catch ex As Exception
            DebugWriter("Error clsViolatorUpdator_ShowSpamAlert", ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Same fetch-and-merge rules as updateURIList, but the list is returned. Each path saves
    ''' today's date before returning, including the already-current branch.
    ''' </summary>
    Public Function getURIList() As DataSet
        Dim dstExisting As New DataSet
        Dim dstNew As New dstURI
        Dim dtExisting As DataTable
        Dim dvExisting As DataView
        Dim drNew As DataRow, drExisting As DataRow
        Dim dtLastUpdateDate As Date

        Try
            ' Pumps pending window messages so a UI thread calling this stays responsive during
            ' the service call and merge.
            Application.DoEvents()
            If getRegSetting("URIUpdateDate") <> Now.ToShortDateString Then
                DebugWriter("updateURIList", "Updating with new data")
                Dim reportingAgent As New OptOutServices.OptOutNotifier
                If getRegSetting("URIUpdateDate") = "" Then
                    DebugWriter("updateURIList", "Never Updated")
                    dtLastUpdateDate = CDate("1/1/00")
                    If System.IO.File.Exists(getExePath() & "urilist.dst") Then
                        DebugWriter("updateURIList", "Deleting Old File")
                        Kill(getExePath() & "urilist.dst")
                    End If
                Else
                    If Not System.IO.File.Exists(getExePath() & "urilist.dst") Then
                        dtLastUpdateDate = CDate("1/1/00")
                        DebugWriter("updateURIList", "File Does not exist")
                    Else
                        dtLastUpdateDate = CDate(getRegSetting("URIUpdateDate"))
                    End If
                End If
                DebugWriter("getURIList", "Calling Service to get data")
                dstExisting = reportingAgent.getURIListByDate(dtLastUpdateDate)
                DebugWriter("getURIList", "Service Call Complete")
                If System.IO.File.Exists(getExePath() & "urilist.dst") Then
                    'import old dst file then kill the old one
                    '################Begin merge logic based on D
                    'Import old file into a temp dst
                    '       now loop through the new data and make applicable changes
                    '       when done merging ---kill the old file
                    '       write the file back out
                    DebugWriter("updateURIList", "Loading Existing Data")
                    dstNew.ReadXml(getExePath() & "urilist.dst")
                    dtExisting = dstNew.Tables(0)

                    For Each drExisting In dstExisting.Tables(0).Rows
                        ' Called once per merged row to keep the message loop running through long
                        ' lists.
                        Application.DoEvents()
                        dvExisting = dtExisting.DefaultView
                        dvExisting.RowFilter = "ID=" & drExisting.Item("ID")
                        If dvExisting.Count = 1 Then
                            If drExisting.Item("D") = 1 Then
                                dvExisting.Delete(0)
                            Else
                                dvExisting.Item(0).Item("URI") = drExisting.Item("URI")
                            End If
                        Else
                            If drExisting.Item("D") = 0 Then
                                drNew = dtExisting.NewRow
                                drNew.Item("ID") = drExisting.Item("ID")
                                drNew.Item("URI") = drExisting.Item("URI")
                                drNew.Item("D") = 0
                                dtExisting.Rows.Add(drNew)
                            End If
                        End If
                    Next
                    '################End merge logic based on D
                    DebugWriter("updateURIList", "Deleting Old File after update")
                    Kill(getExePath() & "urilist.dst")
                    DebugWriter("updateURIList", "Writing New File")
                    dstNew.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("getURIList", "Update Complete")
                    ' Saved only after the merged file is written, so a failure before this point
                    ' leaves the old date.
                    saveRegSetting("URIUpdateDate", Now.ToShortDateString)
                    Return dstNew
                Else
                    'write out the data
                    DebugWriter("updateURIList", "No old file - using new data pull")
                    dstExisting.WriteXml(getExePath() & "urilist.dst")
                    DebugWriter("getURIList", "Wrote file")
                    saveRegSetting("URIUpdateDate", Now.ToShortDateString)
                    Return dstExisting
                End If

            Else
                DebugWriter("getURIList", "Reading existing file")
                dstNew.ReadXml(getExePath() & "urilist.dst")
                DebugWriter("updateURIList", "File read complete")
                saveRegSetting("URIUpdateDate", Now.ToShortDateString)
                Return dstNew
            End If
        Catch ex As Exception
            DebugWriter("Error Cleanser_GetURIListThread", ex.ToString)
            If System.IO.File.Exists(getExePath() & "urilist.dst") Then
                ' Emptied first, as a failed merge may have left the file's rows in it.
                dstNew.Clear()
                dstNew.ReadXml(getExePath() & "urilist.dst")
                Return dstNew
            Else
                ' Returns Nothing with the date cleared, so the next call starts again from the
                ' baseline date.
                saveRegSetting("URIUpdateDate", "")
                Return Nothing
            End If
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Receives the URI list, or Nothing when the update failed and no local file exists.
    ''' </summary>
    Public Delegate Sub CallBack(ByVal dstViolators As DataSet)

End Class
