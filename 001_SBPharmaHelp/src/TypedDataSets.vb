Imports System.Data

''' <summary>
''' The order list of CreateJobFiles as a DataSet typed by its schema JobList.xsd (embedded).
''' </summary>
<System.ComponentModel.DesignerCategory("Code")>
Public Class JobList
    Inherits DataSet

    Public Sub New()
        Using xsd As IO.Stream = GetType(JobList).Assembly.GetManifestResourceStream("SBPharmaHelp.JobList.xsd")
            ReadXmlSchema(xsd)
        End Using
    End Sub
End Class

''' <summary>
''' One job file of CreateJobFiles as a DataSet typed by its schema ROOT.xsd (embedded).
''' </summary>
<System.ComponentModel.DesignerCategory("Code")>
Public Class ROOT
    Inherits DataSet

    Public Sub New()
        Using xsd As IO.Stream = GetType(ROOT).Assembly.GetManifestResourceStream("SBPharmaHelp.ROOT.xsd")
            ReadXmlSchema(xsd)
        End Using
    End Sub
End Class
