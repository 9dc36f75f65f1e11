' InitVessel pairs each native vessel handle with a fresh MyVesselClass through the wrapper's Init
' and returns its result. ExitVessel hands such a handle to the wrapper's Exit, and the module
' hooks do nothing.
Imports Orbiter.Interfaces
Imports Orbiter.Wrapper

Namespace MyVesselTemplate
Friend Class MyVesselTemplateModule
    Implements VesselModule

    Public Sub ExitVessel(ByVal vessel As IntPtr) Implements VesselModule.ExitVessel
        Orbiter.Wrapper.Vessel.Exit(vessel)
    End Sub

    Public Function InitVessel(ByVal vessel As IntPtr, ByVal flightModel As Integer) As IntPtr Implements VesselModule.InitVessel
        Return Orbiter.Wrapper.Vessel.Init(vessel, flightModel, New MyVesselClass)
    End Function

    Public Sub InitModule(ByVal nativeDLL As IntPtr) Implements Orbiter.Interfaces.VesselModule.InitModule

    End Sub

    Public Sub ExitModule(ByVal nativeDLL As IntPtr) Implements Orbiter.Interfaces.VesselModule.ExitModule

    End Sub
End Class
End Namespace
