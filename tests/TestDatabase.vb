Imports System.IO
Imports Xunit
Imports Zallevia.Framework.DataServices

' The tests share one AppDomain "DataDirectory" (below), so test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh copy of the stand-in database for tests. The tests' connection string (App.config) keeps its data file
''' in |DataDirectory|; Fresh points that at a new empty folder, so the next connection builds the database anew
''' from ZalleviaFramework/database. Call TestDatabase.Fresh() in a test class's constructor.
''' </summary>
Public NotInheritable Class TestDatabase

    Private Shared s_sFolder As String

    ''' <summary>A new database built from the .sql files; DataAction's result cache is emptied.</summary>
    Public Shared Sub Fresh()
        Use(Nothing)
    End Sub

    ''' <summary>As on a new start: the data file, copied to a new folder, is loaded from there by the next connection.</summary>
    Public Shared Sub Reopen()
        Use(s_sFolder)
    End Sub

    Private Shared Sub Use(ByVal CopyFrom As String)
        Dim folder As String = Path.Combine(Path.GetTempPath(), "zallevia-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        If CopyFrom IsNot Nothing Then
            For Each f As String In Directory.GetFiles(CopyFrom)
                File.Copy(f, Path.Combine(folder, Path.GetFileName(f)))
            Next
        End If
        If s_sFolder IsNot Nothing Then Directory.Delete(s_sFolder, True)
        s_sFolder = folder
        AppDomain.CurrentDomain.SetData("DataDirectory", folder)
        DataAction.ClearCache()
    End Sub

End Class
