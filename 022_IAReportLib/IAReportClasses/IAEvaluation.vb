Imports System.Reflection

''' <summary>
''' What the licence allows: full product, evaluation, or neither. It asks the licence assembly named
''' in the registry (HKLM OurKey, LicenseAssembly), as the add-in's start-up does; a refusal, or no
''' licence assembly, leaves the product neither full nor evaluation.
''' </summary>
Public Class IAEvaluation

    Public Sub getLicenseInfo()
        Dim reporter As New IAReporterClass
        Dim licenseAssemblyPath As Object = ""
        IAReporterClass.ProductIsFull = False
        IAReporterClass.ProductIsEval = False
        IAReporterClass.ProductInExtendPeriod = False
        reporter.fReadValue("HKLM", IAServiceCore.IAService.OurKey, "LicenseAssembly", "", licenseAssemblyPath)
        If String.IsNullOrEmpty(CStr(licenseAssemblyPath)) Then Return
        Try
            Dim licType As Type = Assembly.LoadFrom(CStr(licenseAssemblyPath)).GetType("ValmeVex.License.License", True)
            licType.GetMethod("CheckLicense", BindingFlags.Public Or BindingFlags.Static, Nothing, New Type() {}, Nothing).Invoke(Nothing, New Object() {})
            IAReporterClass.ProductIsFull = True
        Catch ex As Exception
            IAEngine.IADebug.WriteLine("IAEvaluation/getLicenseInfo, not licensed: " & ex.Message)
        End Try
    End Sub

End Class
