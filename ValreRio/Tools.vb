' Finds a usable ICrystalDefinition by trying three library bindings in order, 13, 12 and then 10,
' and keeping the first one whose init returns an object. RuntimeCrystalReportVersion repeats this
' search on every call and caches nothing.
Imports GarreVik

Public Class Tools

    Public Shared Function getCrystalTools(ByVal pAppName As String) As ICrystalDefinition

        Dim crystalTools As ICrystalDefinition = Nothing
        ' A failed init counts the same as a Nothing result, so the next binding is tried.
        Try

            crystalTools = IXVINOR_CrystalLib_13.CrystalLibTools.init(pAppName)
        Catch ex As Exception
            crystalTools = Nothing
        End Try

        If crystalTools Is Nothing Then
            Try

                crystalTools = IXVINOR_CrystalLib_12.CrystalLibTools.init(pAppName)
            Catch ex As Exception
                crystalTools = Nothing
            End Try

        End If


        If crystalTools Is Nothing Then

            Try

                crystalTools = IXVINOR_CrystalLib_10.CrystalLibTools.init(pAppName)
            Catch ex As Exception
                crystalTools = Nothing
            End Try
        End If

        ' Reached only when all three attempts gave Nothing, so callers get an exception, never
        ' Nothing.
        If crystalTools Is Nothing Then

            Throw New Exception("Aucun Runtime CrystalReport n'a été détecté sur le poste")
        End If

        Return crystalTools
    End Function

    Public Shared Function RuntimeCrystalReportVersion(ByVal pAppName As String) As String

        Return getCrystalTools(pAppName).RuntimeCrystalReportVersion()
    End Function


End Class
