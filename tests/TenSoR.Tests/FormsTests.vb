Imports System.Reflection

Public Class FormsTests

    ''' <summary>Every form with a parameterless constructor builds from its designer code and resources.</summary>
    <Fact>
    Public Sub EveryFormIsCreatedWithItsResources()
        Dim failures As New List(Of String)
        Dim count As Integer = 0
        For Each t As Type In GetType(Global.TenSoR.frmMain).Assembly.GetTypes()
            ' GetConstructor with Type.EmptyTypes finds only a public parameterless constructor,
            ' so abstract forms and forms without one are skipped rather than counted or reported.
            If Not GetType(Form).IsAssignableFrom(t) OrElse t.IsAbstract OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Continue For
            Try
                ' Each form is disposed as soon as it is built, so only its constructor, designer
                ' code and resource loading are exercised.
                Using f As Form = CType(Activator.CreateInstance(t), Form)
                    count += 1
                End Using
            Catch ex As TargetInvocationException
                ' Activator.CreateInstance wraps a constructor's exception in
                ' TargetInvocationException, so the inner exception names the real failure; any
                ' other exception type ends the test at once instead of being listed.
                failures.Add(t.Name & ": " & ex.InnerException.GetType.Name & " " & ex.InnerException.Message)
            End Try
        Next
        Assert.Empty(failures)
        Assert.True(count >= 26, count & " forms")
    End Sub

End Class
