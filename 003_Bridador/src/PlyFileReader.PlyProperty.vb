Partial Friend Class PlyFileReader

	''' <summary>
	''' One property line of a PLY element header: a scalar (PlyProperty) or a list (PlyPropertyList).
	''' The reader tells the two apart by type.
	''' </summary>
	Private Interface IPlyProperty
	End Interface

End Class
