''' <summary>
''' The template add-on through its entry points, as the host stand-in calls them.
''' </summary>
Public Class MyVesselClassTests
    ReadOnly addOn As Assembly = Host.Load("ShuttleVBdotNET")
    ReadOnly hVessel As IntPtr = Host.CreateVessel("VB-01", "ShuttleVBdotNET")

    ''' <summary>
    ''' Each test calls InitModule before ovcInit, then returns the handle that ovcInit gives back,
    ''' which Host.Managed maps to the managed vessel.
    ''' </summary>
    Private Function InitVessel() As IntPtr
        Host.Call(addOn, "InitModule", New IntPtr(7))
        Return Host.Call(addOn, "ovcInit", hVessel, 1)
    End Function

    <Fact>
    Public Sub InitVesselBindsThisAndBaseToTheHostVessel()
        Dim vessel As Vessel2 = Host.Managed(InitVessel())
        Assert.Equal("ShuttleVBdotNET.MyVesselClass", vessel.GetType().FullName)
        Assert.Equal(hVessel, vessel.This.Handle)
        ' &HFFFFFFF is 28 set bits, the same count the callback test expects from Host.Session.
        Assert.Equal(CType(&HFFFFFFF, Vessel2Callback), vessel.Base.CallbackSetting)
    End Sub

    <Fact>
    Public Sub EveryCallbackReachesTheClass()
        Dim vessel As IntPtr = InitVessel()
        Assert.Equal(28, Host.Session.Length)
        For Each callback In Host.Session
            ' The callback name is the failure message, so a failing assert names the callback
            ' that did not reach the class.
            Assert.True(Host.Send(vessel, callback), callback.Callback.ToString())
        Next
    End Sub

    <Fact>
    Public Sub ExitVesselReleasesIt()
        ' Only a weak reference leaves InitAndExit, so the vessel stays alive only if something
        ' still holds it after ovcExit.
        Dim vessel As WeakReference = InitAndExit()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Assert.False(vessel.IsAlive)
    End Sub

    ''' <summary>
    ''' NoInlining keeps the strong references in their own frame, so they are gone before the
    ''' caller collects.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Private Function InitAndExit() As WeakReference
        Dim vessel As IntPtr = InitVessel()
        ' Assigning to the function name sets the result and still lets ovcExit run afterwards.
        InitAndExit = New WeakReference(Host.Managed(vessel))
        Host.Call(addOn, "ovcExit", vessel)
    End Function
End Class
