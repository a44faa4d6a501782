''' <summary>
''' Hosts two vehicle controls, appends their status messages to a text box, and keeps their shown
''' nodes in step.
''' </summary>
Public Class frmMain

    Private Sub Status(ByVal sStatus As String) Handles ucLoadedVehicle1.VehicleStatus, ucLoadedVehicle2.VehicleStatus
        txtStatus.AppendText(sStatus & vbCrLf)
    End Sub

    ''' <summary>
    ''' Index 1 makes control 2 show the node and any other index makes control 1 show it. Both
    ''' controls then call MatchNode with the other's current node, control 1 first.
    ''' </summary>
    Private Sub UpdatedNodeID(ByVal Index As Integer, ByVal NodeID As UInt16) Handles ucLoadedVehicle2.UpdatedModule, ucLoadedVehicle1.UpdatedModule
        If Index = 1 Then
            ucLoadedVehicle2.ShowNodeByID(NodeID)
        Else
            ucLoadedVehicle1.ShowNodeByID(NodeID)
        End If

        ucLoadedVehicle1.MatchNode(ucLoadedVehicle2.CurrentNode)

        ucLoadedVehicle2.MatchNode(ucLoadedVehicle1.CurrentNode)

    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Loads the module names from the ini file at startup.
        LoadINIFile()
    End Sub

    Private Sub chkBinary_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkBinary.CheckedChanged
        ucLoadedVehicle1.Binary = chkBinary.Checked
        ucLoadedVehicle2.Binary = chkBinary.Checked
    End Sub
End Class
