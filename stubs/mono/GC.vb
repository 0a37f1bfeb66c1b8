' Stand-in for System.GC as FTPUPDOWN calls it, compiled in on non-Windows builds only: Mono's
' GC.WaitForFullGCComplete throws NotImplementedException. Declared in the root namespace, so the
' program's unqualified GC binds here. Collect hands on to the runtime; WaitForFullGCComplete
' answers what the .NET Framework answers when no full-GC notification is registered.
Public NotInheritable Class GC
    Public Shared Sub Collect()
        System.GC.Collect()
    End Sub

    Public Shared Function WaitForFullGCComplete() As GCNotificationStatus
        Return GCNotificationStatus.NotApplicable
    End Function
End Class
