Namespace Internal

    ''' <summary>
    ''' A control found by ControlUtil.TraverseControls.
    ''' </summary>
    Public Class ControlInfo

        Public Control As System.Web.UI.Control

        Public Sub New(ByVal ctl As System.Web.UI.Control)
            Control = ctl
        End Sub

    End Class

    Public Class ControlUtil

        ''' <summary>
        ''' Every control of the given type under parent, depth first in page order.
        ''' Returns an empty array when there is none.
        ''' </summary>
        Public Shared Function TraverseControls(ByVal parent As System.Web.UI.Control, ByVal controlType As Type) As ControlInfo()
            Dim found As New ArrayList
            If Not parent Is Nothing Then AddControls(parent, controlType, found)
            Return CType(found.ToArray(GetType(ControlInfo)), ControlInfo())
        End Function

        Private Shared Sub AddControls(ByVal parent As System.Web.UI.Control, ByVal controlType As Type, ByVal found As ArrayList)
            Dim ctl As System.Web.UI.Control
            For Each ctl In parent.Controls
                If controlType.IsInstanceOfType(ctl) Then found.Add(New ControlInfo(ctl))
                If ctl.HasControls() Then AddControls(ctl, controlType, found)
            Next
        End Sub

    End Class

End Namespace
