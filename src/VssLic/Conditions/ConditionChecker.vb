Imports System.Reflection

Namespace Conditions

    ''' <summary>
    ''' Checks that the components the running program is built on can be loaded.
    ''' </summary>
    Public NotInheritable Class ConditionChecker

        ''' <summary>
        ''' Loads every assembly the entry program references. Returns False when one is missing;
        ''' each missing one is logged, and a message is shown only when showMessage is set and
        ''' the process can show UI.
        ''' </summary>
        Public Shared Function CheckComponents(ByVal showMessage As Boolean, ByVal stopAtFirst As Boolean) As Boolean
            Dim bAllPresent As Boolean = True
            Dim entry As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetCallingAssembly())
            For Each reference As AssemblyName In entry.GetReferencedAssemblies()
                Try
                    Assembly.Load(reference)
                Catch ex As Exception
                    bAllPresent = False
                    If Logging.LoggerFactory.Current() IsNot Nothing Then
                        Logging.LoggerFactory.Current().WriteToLog("ConditionChecker", "CheckComponents", reference.FullName, ex.Message)
                    End If
                    If showMessage AndAlso Environment.UserInteractive Then
                        MessageBox.Show(reference.FullName & Environment.NewLine & ex.Message, entry.GetName().Name, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    If stopAtFirst Then Exit For
                End Try
            Next
            Return bAllPresent
        End Function

    End Class

End Namespace
