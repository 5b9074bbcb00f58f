''' <summary>
''' The forms a tap opens as dialogs (help, reviews): caught and closed while the tap runs.
''' </summary>
Module TestForms

    ''' <summary>Runs action and closes each form of type T it opens; returns the last one.</summary>
    Public Function Opened(Of T As Form)(ByVal action As Action) As T
        Dim found As T = Nothing
        TestDevice.Watching(action, Sub()
                                        For Each f As T In Application.OpenForms.OfType(Of T).ToList()
                                            found = f
                                            f.Close()
                                        Next
                                    End Sub)
        Return found
    End Function

    ''' <summary>True when nothing lies over control at its point (x, y) on form.</summary>
    Public Function Uncovered(ByVal form As Form, ByVal control As Control, ByVal x As Integer, ByVal y As Integer) As Boolean
        Dim top As Control = form.GetChildAtPoint(form.PointToClient(control.PointToScreen(New Drawing.Point(x, y))), GetChildAtPointSkip.Invisible)
        Return top Is control OrElse top.Contains(control)
    End Function

End Module
