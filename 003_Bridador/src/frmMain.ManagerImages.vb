Partial Class frmMain

    ''' <summary>
    ''' The icons of the outline tree at the positions its nodes give as image indexes: the
    ''' pictures that ImageIndex names, from position 100 on, and blank images of the given size
    ''' at the positions below, which the nodes refer to by number.
    ''' </summary>
    Private Shared Function ManagerTreeImages(ByVal size As Size) As Image()
        Dim images As New List(Of Image)
        For position As Integer = 0 To ImageIndex.Displacement - 1
            images.Add(New Bitmap(size.Width, size.Height))
        Next
        images.AddRange({My.Resources.displacement, My.Resources.electric_current, My.Resources.radiation,
                         My.Resources.robin, My.Resources.velocity, My.Resources.StressLinearization,
                         My.Resources.FolderNamedSelections, My.Resources.contact_conductance,
                         My.Resources.element_axes, My.Resources.GeometryAssembly,
                         My.Resources.GeometryAssemblyDotted, My.Resources.moment, My.Resources.element_offset,
                         My.Resources.fluid_pressure, My.Resources.TableResults, My.Resources.pressure,
                         My.Resources.elastic_support, My.Resources.pinned_support, My.Resources.node_temperature})
        Return images.ToArray()
    End Function

End Class
