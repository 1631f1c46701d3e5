Imports System.IO
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Xml
Imports System.Xml.Serialization

Friend Class InvokeWebService
    ''' <summary>
    ''' Callers need unrestricted security permission.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission( _
       System.Security.Permissions.SecurityAction.Demand, _
       Unrestricted:=True)> _
    Friend Shared Function CallWebService(ByVal webServiceAsmxUrl As String, _
        ByVal serviceName As String, ByVal methodName As String, _
            ByVal args() As Object, Optional ByVal UserName As String = "", Optional ByVal Password As String = "") As Object

        Try
            Dim description As ServiceDescription
            Using client As New System.Net.WebClient()
                ' A user name of only spaces counts as blank, so no credentials are sent.
                If RTrim(UserName) <> "" Then
                    'Network user for web service
                    client.Credentials = New System.Net.NetworkCredential(UserName, Password)
                End If
                ' "?wsdl" is appended, so the address must be the bare endpoint, e.g. "Service.asmx"
                ' is read as "Service.asmx?wsdl".
                Using wsdlStream As Stream = client.OpenRead(webServiceAsmxUrl + "?wsdl") ' Connect to the web service and
                    description = ServiceDescription.Read(wsdlStream) ' Read the WSDL file 
                End Using
            End Using

            Dim importer As New ServiceDescriptionImporter
            ' Only the SOAP 1.2 binding is imported.
            importer.ProtocolName = "Soap12"
            importer.AddServiceDescription(description, Nothing, Nothing)
            importer.Style = ServiceDescriptionImportStyle.Client
            importer.CodeGenerationOptions = CodeGenerationOptions.GenerateProperties


            ' Compile the proxy class. ---------------------------------

            ' Create a CodeDOM namespace
            Dim codeNS As New CodeNamespace()

            Dim codeUnit As New CodeCompileUnit()
            ' The namespace has no name, so the proxy classes compile at top level and serviceName
            ' must be the bare class name.
            codeUnit.Namespaces.Add(codeNS)

            ' Import WSDL into a CodeDom namespace by
            ' calling ServiceDescriptionImporter.Import.
            Dim warning As ServiceDescriptionImportWarnings = importer.Import(codeNS, codeUnit)

            ' Any import warning, even a non-fatal one, skips compiling and returns Nothing,
            ' because the flags value is 0 only when there are none.
            If warning = 0 Then
                ' Create a code provider.
                Dim provider As CodeDomProvider = CodeDomProvider.CreateProvider("VB")

                ' Compile assembly from source string by using the code provider.
                Dim assemblyReferences() As String = _
                New String() {"System.dll", _
                    "System.Web.Services.dll", _
                    "System.Web.dll", _
                    "System.Xml.dll", _
                    "System.Data.dll"}
                Dim parms As New CompilerParameters(assemblyReferences)
                Dim results As CompilerResults = provider.CompileAssemblyFromDom(parms, codeUnit)

                ' Check for errors.
                If results.Errors.Count > 0 Then
                    Return Nothing
                End If

                ' Get an object of the proxy class.
                Dim o As Object = results.CompiledAssembly.CreateInstance(serviceName)

                ' Get MethodInfo object to call this method using Reflection
                Dim mi As System.Reflection.MethodInfo = o.GetType().GetMethod(methodName)

                ' Call the method
                Return mi.Invoke(o, args)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' A failed step is passed on, so callers can tell it from a method that returned
            ' Nothing.
            Throw ex
        End Try

    End Function
End Class
