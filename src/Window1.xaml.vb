' Scans the numbered subkeys "0000", "0001" and on under one registry class key until a subkey's
' DriverDesc matches a fixed description. It then reads that subkey's two Settings values and
' shows them in the OpMode and BufSz lists. The subkey index is kept in RegSubNum so that
' save_Click writes the chosen values back to the same subkey and then ends the program. Loaded
' must therefore run before any save.
Imports Microsoft.VisualBasic
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports Microsoft.Win32

Public Class Window1

    Public OpModeVal As Double
    Public BufSzVal As Double
    Public RegSubNum As Integer

    ''' <summary>
    ''' Subkey names are appended as four-digit numbers, so RegSub 3 gives "...\0003".
    ''' </summary>
    Public Const KeyBase As String = "HKEY_LOCAL_MACHINE\SYSTEM\CurrentControlSet\Control\Class\{4D36E96C-E325-11CE-BFC1-08002BE10318}\"
    Private Sub save_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles save.Click
        ' The operating mode is stored one-based, so selected index 0 writes 1.
        My.Computer.Registry.SetValue(KeyBase & Format(RegSubNum, "0000") & "\Settings", "OperatingMode", MainWin.OpMode.SelectedIndex + 1)

        Dim BufSzParam As Integer

        ' This maps list positions to stored sizes; the reverse table in Window1_Loaded must stay
        ' in step with it.
        Select Case MainWin.BufSz.SelectedIndex
            Case 0
                BufSzParam = 80
            Case 1
                BufSzParam = 128
            Case 2
                BufSzParam = 256
            Case 3
                BufSzParam = 512
            Case 4
                BufSzParam = 768
        End Select

        My.Computer.Registry.SetValue(KeyBase & Format(RegSubNum, "0000") & "\Settings", "ASIOBufferSize", BufSzParam)

        End
    End Sub

    Private Sub Window1_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Dim DriverDesc As String = ""
        Dim QuattroFound As Boolean = True

        Dim BufSzParam As Double = 256
        Dim RegSub As Integer
        Dim OpModeSetting As Double = 5

        ' GetValue returns Nothing when the numbered subkey doesn't exist, so the scan stops at
        ' the first gap in numbering.
        Do
            Try
                Dim DescValue As Object = My.Computer.Registry.GetValue(KeyBase & Format(RegSub, "0000"), "DriverDesc", "")

                If DescValue Is Nothing Then
                    QuattroFound = False

                    Exit Do
                End If

                DriverDesc = DescValue
            Catch
                QuattroFound = False

                Exit Do
            End Try

            If DriverDesc = "M-Audio Quattro" Then
                Exit Do
            End If

            RegSub = RegSub + 1
        Loop

        Try
            ' This reads from the subkey where the loop stopped; a read that throws leaves the
            ' preceding default in place.
            BufSzParam = My.Computer.Registry.GetValue(KeyBase & Format(RegSub, "0000") & "\Settings", "ASIOBufferSize", Nothing)
            OpModeSetting = My.Computer.Registry.GetValue(KeyBase & Format(RegSub, "0000") & "\Settings", "OperatingMode", Nothing)
        Catch
        End Try

        If Not QuattroFound Then
            MsgBox("Unable to locate the Quattro driver settings in the registry.", MsgBoxStyle.Critical, MainWin.Title)

            End
        End If

        ' This undoes the one-based storage, so a stored 5 selects index 4.
        MainWin.OpMode.SelectedIndex = OpModeSetting - 1

        Select Case BufSzParam
            Case 80
                MainWin.BufSz.SelectedIndex = 0
            Case 128
                MainWin.BufSz.SelectedIndex = 1
            Case 256
                MainWin.BufSz.SelectedIndex = 2
            Case 512
                MainWin.BufSz.SelectedIndex = 3
            Case 768
                MainWin.BufSz.SelectedIndex = 4
        End Select

        BufSzVal = BufSzParam
        OpModeVal = OpModeSetting
        ' Kept so that save_Click targets the same subkey.
        RegSubNum = RegSub
    End Sub
End Class
