' Creates objects at run time from a class name inside a DLL. It reuses an assembly already loaded
' in the current AppDomain. Otherwise it loads the DLL from the application path, first
' downloading it on demand when the program was started through the launcher. R_InitFromLauncher
' prepares the INI file and sets R_GlobalVar.__IsRunFromLauncher, which R_DynamicLoadObject later
' reads, so it must run first for downloads to happen. Both methods collect errors in an
' R_Exception and raise them after their try block.
Imports System.Reflection
Imports System.Linq
Imports R_Common

Public Class R_DeployUtility
    ''' <summary>
    ''' The launcher flag is set only after PrepareINIFile returns, so if preparing the INI file
    ''' throws, the flag stays False and the error is raised through R_Exception.
    ''' </summary>
    Public Shared Sub R_InitFromLauncher(ByVal pcRemoteUrl As String, ByVal pcInfoFileName As String) 'pcRemoteUrl = Alamat Survey dan yang lainnya, pcInfofileName = Survey.info
        Dim loEx As R_Exception = New R_Exception
        Try
            R_Deployment.R_Download.PrepareINIFile(pcRemoteUrl, pcInfoFileName, "")
            R_GlobalVar.__IsRunFromLauncher = True
        Catch ex As Exception
            loEx.Add(ex)
        End Try
        loEx.ThrowExceptionIfErrors()
    End Sub

    Public Shared Function R_DynamicLoadObject(ByVal pcDllName As String, Optional ByVal pcNameSpace As String = Nothing, Optional ByVal pcObjectName As String = Nothing, Optional ByVal paParameters As Object() = Nothing) As Object
        Dim loRtn As Object = Nothing
        Dim loObj As Type

        Dim loAssembly As System.Reflection.Assembly
        Dim lcNameSpace As String
        Dim lcObjectName As String
        Dim lcFileDLL As String

        Dim loRtnEx As R_Exception
        loRtnEx = New R_Exception()

        Try
            ' Defaults: with only pcDllName = "Sales", namespace and class name are both "Sales",
            ' so the type looked up is "Sales.Sales" in Sales.dll.
            If String.IsNullOrEmpty(pcNameSpace) Then
                lcNameSpace = pcDllName.Trim
            Else
                lcNameSpace = pcNameSpace.Trim
            End If

            If String.IsNullOrEmpty(pcObjectName) Then
                lcObjectName = lcNameSpace
            Else
                lcObjectName = pcObjectName.Trim
            End If
            loAssembly = GetAssemblyFromDomain(pcDllName.Trim)
            If loAssembly Is Nothing Then

                'proses get file bila asseembly belum ada

                If R_GlobalVar.__IsRunFromLauncher Then
                    ' Only a launcher start downloads; otherwise the DLL must already be in the
                    ' application path.
                    R_Deployment.R_Download.DownloadOnDemandFile(pcDllName.Trim & ".dll", "", "")
                End If

                lcFileDLL = R_Deployment.R_Download.GetAppPath() & pcDllName.Trim & ".dll"

                If IO.File.Exists(lcFileDLL) Then
                    loAssembly = Assembly.LoadFrom(lcFileDLL)
                Else
                    ' Exit Try skips type lookup and creation, so loRtn stays Nothing and the
                    ' EFC003 error is raised by ThrowExceptionIfErrors below.
                    loRtnEx.Add(R_ExternalException.R_GetClassError("EFC003", "", "", "[" & pcDllName.Trim & ".dll" & "]"))
                    Exit Try
                End If

            End If

            ' ignoreCase True makes the lookup case-insensitive, and throwOnError False yields
            ' Nothing for a missing type, which is reported as EFC002.
            loObj = loAssembly.GetType(lcNameSpace & "." & lcObjectName, False, True)
            If loObj Is Nothing Then
                loRtnEx.Add(R_ExternalException.R_GetClassError("EFC002", "", "", "[" & lcNameSpace & "." & lcObjectName & "]"))
                Exit Try
            End If

            ' With paParameters Nothing the parameterless constructor is used; otherwise a
            ' constructor matching the argument types.
            loRtn = Activator.CreateInstance(loObj, paParameters)

        Catch ex As Exception
            loRtnEx.Add(ex)
        End Try

        loRtnEx.ThrowExceptionIfErrors()

        Return loRtn
    End Function

    Private Shared Function GetAssemblyFromDomain(ByVal pcAssemblyName As String) As System.Reflection.Assembly
        Dim loAssembly As Assembly = Nothing
        ' Compares simple assembly names case-insensitively; FirstOrDefault gives Nothing when no
        ' match, which sends the caller to the disk path.
        loAssembly = System.AppDomain.CurrentDomain.GetAssemblies().Where(Function(x)
                                                                              Return x.GetName().Name.Equals(pcAssemblyName.Trim, StringComparison.InvariantCultureIgnoreCase)
                                                                          End Function).Select(Function(x) x).FirstOrDefault()
        Return loAssembly
    End Function
End Class
