' Replacement for the maker's R_Common library (not the original): R_Utility, the shared helpers (copying, messages, hashing, files, WCF behaviours).
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.Serialization
Imports System.Security.Cryptography
Imports System.ServiceModel.Configuration
Imports System.ServiceModel.Description
Imports System.Text

Namespace Global.R_Common

    Public Class R_Utility

        Private Shared ReadOnly _ResourceManagers As New Dictionary(Of String, ResourceManager)

        ''' <summary>Deep copy through the data-contract serializer of the object's own runtime type; Nothing stays Nothing.</summary>
        Public Shared Function Clone(ByVal poSource As Object) As Object
            If poSource Is Nothing Then Return Nothing
            ' A Type is shared, not copied; tables copy themselves (the serializer needs a table name).
            If TypeOf poSource Is Type Then Return poSource
            If TypeOf poSource Is DataTable Then Return DirectCast(poSource, DataTable).Copy()
            If TypeOf poSource Is DataSet Then Return DirectCast(poSource, DataSet).Copy()
            Dim loSerializer As New DataContractSerializer(poSource.GetType())
            Using loStream As New MemoryStream()
                loSerializer.WriteObject(loStream, poSource)
                loStream.Position = 0
                Return loSerializer.ReadObject(loStream)
            End Using
        End Function

        ''' <summary>Text of a key in the resource set "AssemblyName.BaseName" of the anchor type's assembly
        ''' (without a base name: the anchor type's own resources). Culture Nothing is the current UI culture.
        ''' A missing key gives Nothing; a missing resource set throws MissingManifestResourceException.</summary>
        Public Shared Function R_GetMessage(ByVal poAnchorType As Type, ByVal pcKey As String, Optional ByVal poCulture As CultureInfo = Nothing, Optional ByVal pcBaseName As String = Nothing) As String
            Dim loAssembly As Assembly = poAnchorType.Assembly
            Dim lcFullName As String
            If String.IsNullOrEmpty(pcBaseName) Then
                lcFullName = poAnchorType.FullName
            Else
                lcFullName = loAssembly.GetName().Name & "." & pcBaseName.Trim
            End If
            Return GetResourceManager(lcFullName, loAssembly).GetString(pcKey, If(poCulture, CultureInfo.CurrentUICulture))
        End Function

        ''' <summary>As above, with the resource assembly given by its name.</summary>
        Public Shared Function R_GetMessage(ByVal pcAssemblyName As String, ByVal pcKey As String, ByVal poCulture As CultureInfo, ByVal pcBaseName As String) As String
            Dim loAssembly As Assembly = Assembly.Load(pcAssemblyName.Trim)
            Dim lcFullName As String = loAssembly.GetName().Name & "." & pcBaseName.Trim
            Return GetResourceManager(lcFullName, loAssembly).GetString(pcKey, If(poCulture, CultureInfo.CurrentUICulture))
        End Function

        Private Shared Function GetResourceManager(ByVal pcFullName As String, ByVal poAssembly As Assembly) As ResourceManager
            Dim lcKey As String = poAssembly.FullName & "|" & pcFullName
            SyncLock _ResourceManagers
                Dim loManager As ResourceManager = Nothing
                If Not _ResourceManagers.TryGetValue(lcKey, loManager) Then
                    loManager = New ResourceManager(pcFullName, poAssembly)
                    loManager.IgnoreCase = True
                    _ResourceManagers(lcKey) = loManager
                End If
                Return loManager
            End SyncLock
        End Function

        ''' <summary>SHA-256 of the password salted with the lower-cased user id, as lower-case hex.</summary>
        Public Shared Function HashPassword(ByVal pcPassword As String, ByVal pcUserId As String) As String
            Dim laInput As Byte() = Encoding.UTF8.GetBytes(If(pcUserId, "").ToLowerInvariant() & ":" & If(pcPassword, ""))
            Using loSha As SHA256 = SHA256.Create()
                Return String.Concat(loSha.ComputeHash(laInput).Select(Function(b) b.ToString("x2")))
            End Using
        End Function

        ''' <summary>Bytes of an object graph, with its types, readable back by NetDataContractSerializer.Deserialize.</summary>
        Public Shared Function Serialize(ByVal poObject As Object) As Byte()
            Using loStream As New MemoryStream()
                Dim loSerializer As New NetDataContractSerializer()
                loSerializer.WriteObject(loStream, poObject)
                Return loStream.ToArray()
            End Using
        End Function

        Public Shared Function GetByteFromFile(ByVal pcFilePath As String) As Byte()
            Return File.ReadAllBytes(pcFilePath)
        End Function

        ''' <summary>True when every character is 7-bit ASCII (Nothing and "" too).</summary>
        Public Shared Function R_IsAscii(ByVal pcText As String) As Boolean
            If pcText Is Nothing Then Return True
            Return pcText.All(Function(c) AscW(c) < 128)
        End Function

        ''' <summary>The endpoint behaviours configured under that name in system.serviceModel/behaviors; an empty list when there are none.</summary>
        Public Shared Function _GetEndPointBehavior(ByVal pcBehaviorName As String) As List(Of IEndpointBehavior)
            Dim loResult As New List(Of IEndpointBehavior)
            Dim loSection As BehaviorsSection = TryCast(System.Configuration.ConfigurationManager.GetSection("system.serviceModel/behaviors"), BehaviorsSection)
            If loSection Is Nothing OrElse Not loSection.EndpointBehaviors.ContainsKey(pcBehaviorName) Then Return loResult

            ' CreateBehavior is not public: reach it by reflection.
            Dim loCreate As MethodInfo = GetType(BehaviorExtensionElement).GetMethod("CreateBehavior", BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            For Each loElement As BehaviorExtensionElement In loSection.EndpointBehaviors(pcBehaviorName)
                Dim loBehavior As IEndpointBehavior = TryCast(loCreate.Invoke(loElement, Nothing), IEndpointBehavior)
                If loBehavior IsNot Nothing Then loResult.Add(loBehavior)
            Next
            Return loResult
        End Function

        ''' <summary>Records whether the library runs inside a designer (context value "DESIGN_MODE").</summary>
        Public Shared Sub _GetProperBehavior(ByVal plDesignMode As Boolean)
            R_Context._SetInternalContext("DESIGN_MODE", plDesignMode)
        End Sub

    End Class

End Namespace
