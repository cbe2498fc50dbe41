Imports System.Xml

''' <summary>
''' A project item that writes itself into the project (.liml) file.
''' </summary>
Friend Interface IProjectEntity

  Sub WriteLimlFile(ByRef Writer As XmlWriter, ByVal analysisType As AnalysisTypeType)

End Interface
