''' <summary>
''' Drives Form1 as a user does, against the firmware stand-in.
''' </summary>
Public Class Form1Tests

    ''' <summary>
    ''' Runs the action, closes the message box it opens and returns that box's text (Nothing if none).
    ''' </summary>
    Private Shared Function AnswerMessageBox(ByVal Action As Action) As String
        Dim Text As String = Nothing
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   Dim Box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(Open) Open.GetType().Name = "MessageBoxForm")
                                   If Box Is Nothing Then Return
                                   ' The message text of Mono's message box.
                                   Text = CStr(Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box))
                                   Box.Close()
                               End Sub
        Timer.Start()
        Action()
        Timer.Dispose()
        Return Text
    End Function

    <Fact>
    Public Sub StartConnectsAndFlushesErrorQueue()
        Using Firmware As New Firmware()
            Using Window As New THD_Sweep.Form1()
                Window.Show()
                Assert.True(Window.Visible)
                Assert.True(Firmware.Saw("Syst:Err?"))
                Assert.True(Firmware.Saw("*GTL"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutFirmwareShowsConnectFailedAndCloses()
        Using Window As New THD_Sweep.Form1()
            Dim Message As String = AnswerMessageBox(AddressOf Window.Show)
            Assert.StartsWith("Connect to UPV firmware failed.", Message)
            Assert.False(Window.Visible)
        End Using
    End Sub

End Class
