' Compares the disc ID stored in a collection profile with the ID read from a disc in an optical
' drive, fetching both through the HTTPJolie service via clsJolie. On load the window checks the
' service version, stops if AnyDVD or DvdFabPasskey is running, and fills the drive list. The
' Check button reads the current profile as XML and decides whether it is a usable single-sided
' DVD or combo profile. It then hands the root node to Check, which reads the drive's ID and
' colours the result. Every handler routes exceptions to clsError.ShowError instead of letting
' them escape.
Imports System.IO
Imports System.Net.Sockets
Imports Newtonsoft.Json

Class MainWindow
    ''' <summary>
    ''' Version compares major, then minor, as integers, so 1.70 means minor 70; a reported 1.9 has
    ''' minor 9 and counts as older.
    ''' </summary>
    Private minVersion As New Version(1, 70)

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            'Is HTTPJolie present?
            If clsJolie.Ping() < minVersion Then
                ' Only a warning: loading carries on after the box is closed.
                MessageBox.Show($"This program needs HTTPJolie version {minVersion} or later!")
            End If

            'AnyDVD running?
            If CheckPrograms() Then
                txtInfo.Text = "You can't have AnyDVD or DvdFabPasskey running!"
                ' Leaving here skips filling the drive list, so the combo box stays empty.
                Exit Sub
            End If

            'Check for optical drives
            Dim optDrives As List(Of String) = GetOpticalDrives()
            If optDrives.Count > 0 Then
                For Each itm As String In optDrives
                    cboDrives.Items.Add(itm)
                Next
                ' Selecting the first entry gives cboDrives.Text a drive root such as "D:\" for
                ' Check to send to the service.
                cboDrives.SelectedIndex = 0
            Else
                txtInfo.Text = "No optical drives found!"
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Check if AnyDVD and DvdFabPasskey are running
    ''' </summary>
    ''' <returns></returns>
    Private Function CheckPrograms() As Boolean

        ' Stays at whatever was found so far if listing processes fails, since the error is shown
        ' and the result still returned.
        Dim result = False

        Try

            For Each P As Process In Process.GetProcesses
                ' Prefix match on the lower-cased name, so any process whose name begins with
                ' these words counts.
                If P.ProcessName.ToLower.StartsWith("anydvdtray") Then
                    result = True
                End If
                If P.ProcessName.ToLower.StartsWith("dvdfabpasskey") Then
                    result = True
                End If
            Next P

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return result
    End Function

    Private Sub btnCheck_Click(sender As Object, e As RoutedEventArgs) Handles btnCheck.Click
        Try
            txtCurrID.Text = "-"
            txtNewID.Text = "-"
            txtCurrID.Background = Brushes.White
            Dim readyToCheck = False

            ' Any status other than "200" reaches the Else branch, whose exception is caught below
            ' and shown.
            Dim res = clsJolie.GetResult("?cmd=""xml""")

            If res.HTTPResult = "200" Then
                Dim isCombo = False
                txtInfo.Text = String.Empty
                txtInfo.Foreground = Brushes.Red

                'Reconstruct the XML
                Dim doc As New Xml.XmlDocument
                doc.LoadXml(res.RawData)

                'Get the root node
                Dim RootNode = doc.SelectSingleNode("DVD")
                txtTitle.Text = RootNode.SelectSingleNode("Title").InnerText

                Dim mTypes = RootNode.SelectSingleNode("MediaTypes")
                ' CBool accepts "True"/"False" text; any other value throws and ends up in the
                ' Catch.
                Dim isBD = CBool(mTypes.SelectSingleNode("BluRay").InnerText)
                Dim isDVD = CBool(mTypes.SelectSingleNode("DVD").InnerText)
                ' A profile marked neither Blu-ray nor DVD leaves readyToCheck False with txtInfo
                ' empty, so nothing is reported.
                If isBD AndAlso Not isDVD Then
                    txtInfo.Text = "This is a Blu-Ray profile, and not subject to Disc ID problems."
                ElseIf isBD AndAlso isDVD Then
                    txtInfo.Text = "This seems to be a combo profile. Make sure it is the DVD in the drive!"
                    isCombo = True
                    readyToCheck = True
                ElseIf isDVD Then
                    readyToCheck = True
                End If

                If readyToCheck Then
                    Dim dInfo = RootNode.SelectSingleNode("Discs")
                    ' Combo profiles skip the one-disc rule, and the dual-sided test that follows
                    ' still reads only the first Disc node.
                    If Not isCombo AndAlso dInfo.ChildNodes.Count <> 1 Then
                        txtInfo.Text = "This program can only check profiles with exactly one disc!"
                        readyToCheck = False
                    ElseIf CBool(dInfo.SelectSingleNode("Disc").SelectSingleNode("DualSided").InnerText) Then
                        txtInfo.Text = "This program cannot check dualsided discs!"
                        readyToCheck = False
                    End If
                End If

                'All checks done. Are we ready?
                If readyToCheck Then
                    Check(RootNode, isCombo)
                Else
                    txtCurrID.Text = "-"
                    txtNewID.Text = "-"
                End If

            Else
                Throw New HTTPJolieException(res.Description)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try
    End Sub

    Private Sub Check(RootNode As Xml.XmlNode, isCombo As Boolean)
        Try
            Dim dData As Xml.XmlNode
            If isCombo Then
                Dim dInfo = RootNode.SelectSingleNode("Discs")
                Dim DiscA = dInfo.ChildNodes(0)
                Dim DiscB = dInfo.ChildNodes(1)
                ' The second disc is chosen when either of its side descriptions contains "DVD";
                ' otherwise the first disc is used.
                If DiscB.SelectSingleNode("DescriptionSideA").InnerText.Contains("DVD") OrElse DiscB.SelectSingleNode("DescriptionSideB").InnerText.Contains("DVD") Then
                    dData = DiscB
                Else
                    dData = DiscA
                End If
            Else
                dData = RootNode.SelectSingleNode("Discs").SelectSingleNode("Disc")
            End If

            Dim sA = dData.SelectSingleNode("DiscIDSideA").InnerText
            Dim sB = dData.SelectSingleNode("DiscIDSideB").InnerText
            ' The stored ID is side A followed by side B, the form compared against the drive's
            ' value below.
            txtCurrID.Text = sA & sB

            'Get DiscID
            Dim res = clsJolie.GetResult($"?cmd=""getinfo""&item=""discid""&drive=""{cboDrives.Text}""")
            If res.HTTPResult = "200" Then
                ' Takes 16 characters starting at offset 7; a reply shorter than 23 characters
                ' makes Substring throw, which the Catch shows.
                txtNewID.Text = res.RawData.Substring(7, 16)
                ' Green for a match, pink for a mismatch; btnCheck_Click resets the colour to
                ' white before each run.
                If txtCurrID.Text = txtNewID.Text Then
                    txtCurrID.Background = Brushes.LightGreen
                Else
                    txtCurrID.Background = Brushes.LightPink
                End If
            ElseIf res.HTTPResult = "417" Then
                txtInfo.Text = "Drive not ready!"
                txtNewID.Text = "n/a"
            Else
                Throw New HTTPJolieException(res.Description)
            End If

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As RoutedEventArgs) Handles mnuAbout.Click
        Dim winAbout As New winAbout
        winAbout.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As RoutedEventArgs) Handles mnuExit.Click
        Close()
    End Sub

    Private Function GetOpticalDrives() As List(Of String)
        Dim result As New List(Of String)
        Try
            ' DriveType.CDRom covers the optical drives Windows reports; if enumeration fails, the
            ' drives found so far are still returned.
            For Each d As DriveInfo In DriveInfo.GetDrives()
                If d.DriveType = DriveType.CDRom Then
                    result.Add(d.Name)
                End If
            Next

        Catch ex As Exception
            clsError.ShowError(ex)
        End Try

        Return result
    End Function

End Class
