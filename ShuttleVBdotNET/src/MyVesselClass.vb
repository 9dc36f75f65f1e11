' Implements the Vessel2 interface as a vessel whose callbacks do nothing yet. It only stores the
' two vessel references assigned through Base and This, and reports a fixed callback setting.
' Every Sub has an empty body. Every Function ends without a Return, so Visual Basic gives it the
' type's default value: 0 for Integer and Double results and False for Boolean ones. Any behaviour
' has to be written into these members, since the interface wiring and signatures are already in
' place.
Imports Orbiter.Interfaces

Public Class MyVesselClass
    Implements Vessel2

    ''' <summary>
    ''' Backing field for This, returned unchanged by its getter; it stays Nothing until something
    ''' outside the class assigns it, since the class never sets it itself.
    ''' </summary>
    Dim MyVessel As Orbiter.Interfaces.Vessel
    ''' <summary>
    ''' Backing field for Base, under the same rule: it is Nothing until assigned from outside.
    ''' </summary>
    Dim MyVessel2 As Orbiter.Interfaces.Vessel2

    ''' <summary>
    ''' Being a Const, CallbackSetting returns this same value for every instance and it cannot
    ''' change at run time; choosing different callbacks means editing this literal.
    ''' </summary>
    Const callbacks As Orbiter.Interfaces.Vessel2Callback = &HFFFFFFF 'I just figured I'd get them all

    Public Property Base() As Orbiter.Interfaces.Vessel2 Implements Vessel2.Base
        Get
            Return MyVessel2
        End Get
        Set(ByVal value As Vessel2)
            MyVessel2 = value
        End Set
    End Property
    Public Property This() As Orbiter.Interfaces.Vessel Implements Vessel2.This
        Get
            Return MyVessel
        End Get
        Set(ByVal value As Vessel)
            MyVessel = value
        End Set
    End Property
    Public ReadOnly Property CallbackSetting() As Orbiter.Interfaces.Vessel2Callback Implements Vessel2.CallbackSetting
        Get
            Return callbacks
        End Get
    End Property

    Public Sub SetClassCaps(ByVal configuration As IntPtr) Implements Vessel2.SetClassCaps
    End Sub

    ''' <summary>
    ''' With no Return, this gives 0.0 for every angle of attack.
    ''' </summary>
    Public Function LiftCoefficient(ByVal angleOfAttack As Double) As Double Implements Vessel2.LiftCoefficient
    End Function

    Public Sub ADCtrlMode(ByVal mode As Integer) Implements Vessel2.ADCtrlMode
    End Sub

    Public Sub Animate(ByVal simt As Double) Implements Vessel2.Animate
    End Sub

    ''' <summary>
    ''' Gives 0 for every key and key state, as ConsumeDirectKey below does, because neither body
    ''' has a Return.
    ''' </summary>
    Public Function ConsumeBufferedKey(ByVal key As Integer, ByVal down As Boolean, ByVal keyState As IntPtr) As Integer Implements Vessel2.ConsumeBufferedKey
    End Function

    Public Function ConsumeDirectKey(ByVal keyState As IntPtr) As Integer Implements Vessel2.ConsumeDirectKey
    End Function

    Public Sub DisposeThis() Implements Vessel2.DisposeThis
    End Sub

    Public Sub DockEvent(ByVal dock As Integer, ByVal mate As IntPtr) Implements Vessel2.DockEvent
    End Sub

    Public Sub DrawHUD(ByVal mode As Integer, ByVal hps As Orbiter.Interfaces.HudPaintSpecification, ByVal hDC As System.IntPtr) Implements Vessel2.DrawHUD
    End Sub

    Public Sub FocusChanged(ByVal getFocus As Boolean, ByVal newVessel As System.IntPtr, ByVal oldVessel As System.IntPtr) Implements Orbiter.Interfaces.Vessel2.FocusChanged
    End Sub

    Public Sub HUDMode(ByVal mode As Integer) Implements Vessel2.HUDMode
    End Sub

    ''' <summary>
    ''' Gives False, as do LoadPanel, LoadVC, PlaybackEvent and the panel and VC mouse and redraw
    ''' functions below, because each ends without a Return.
    ''' </summary>
    Public Function LoadGenericCockpit() As Boolean Implements Vessel2.LoadGenericCockpit
    End Function

    Public Function LoadPanel(ByVal id As Integer) As Boolean Implements Vessel2.LoadPanel
    End Function

    Public Sub LoadStateEx(ByVal scenario As System.IntPtr, ByVal status As System.IntPtr) Implements Vessel2.LoadStateEx
    End Sub

    Public Function LoadVC(ByVal id As Integer) As Boolean Implements Vessel2.LoadVC
    End Function

    Public Sub MFDMode(ByVal mfd As Integer, ByVal mode As Integer) Implements Vessel2.MFDMode
    End Sub

    Public Sub NavMode(ByVal mode As Integer, ByVal active As Boolean) Implements Vessel2.NavMode
    End Sub

    Public Function PanelMouseEvent(ByVal id As Integer, ByVal mouseEvent As Integer, ByVal mx As Integer, ByVal my As Integer) As Boolean Implements Vessel2.PanelMouseEvent
    End Function

    Public Function PanelRedrawEvent(ByVal id As Integer, ByVal mouseEvent As Integer, ByVal surface As System.IntPtr) As Boolean Implements Vessel2.PanelRedrawEvent
    End Function

    Public Function PlaybackEvent(ByVal simt As Double, ByVal event_t As Double, ByVal event_type As String, ByVal event_name As String) As Boolean Implements Vessel2.PlaybackEvent
    End Function

    Public Sub PostCreation() Implements Vessel2.PostCreation
    End Sub

    Public Sub PostStep(ByVal simt As Double, ByVal simdt As Double, ByVal mjd As Double) Implements Vessel2.PostStep
    End Sub

    ''' <summary>
    ''' Takes simt, simdt and mjd like PostStep, but neither one reads them, so any per-step logic
    ''' has to be added to these bodies.
    ''' </summary>
    Public Sub PreStep(ByVal simt As Double, ByVal simdt As Double, ByVal mjd As Double) Implements Vessel2.PreStep
    End Sub

    Public Sub RCSMode(ByVal mode As Integer) Implements Vessel2.RCSMode
    End Sub

    Public Sub SaveState(ByVal scenario As System.IntPtr) Implements Vessel2.SaveState
    End Sub

    Public Sub SetStateEx(ByVal status As Orbiter.Interfaces.VesselStatus2) Implements Vessel2.SetStateEx
    End Sub

    Public Function VCMouseEvent(ByVal id As Integer, ByVal mouseEvent As Integer, ByVal p As Orbiter.Interfaces.Vector3) As Boolean Implements Vessel2.VCMouseEvent
    End Function

    Public Function VCRedrawEvent(ByVal id As Integer, ByVal mouseEvent As Integer, ByVal surface As System.IntPtr) As Boolean Implements Vessel2.VCRedrawEvent
    End Function

    Public Sub VisualCreated(ByVal vis As System.IntPtr, ByVal refCount As Integer) Implements Vessel2.VisualCreated
    End Sub

    Public Sub VisualDestroyed(ByVal vis As System.IntPtr, ByVal refCount As Integer) Implements Vessel2.VisualDestroyed
    End Sub
End Class
