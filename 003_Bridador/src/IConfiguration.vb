''' <summary>
''' A configuration that can produce a deep copy of itself.
''' </summary>
Friend Interface IConfiguration

  Function DeepCopyOnce() As IConfiguration

End Interface

''' <summary>
''' A set of configurations with one active, which can be copied as a whole.
''' </summary>
Friend Interface IConfigurationCollection

  Function Contains(conf As IConfiguration) As Boolean

  Function Configurations() As List(Of IConfiguration)

  Function DeepCopyOnce() As IConfigurationCollection

  ReadOnly Property ActiveConfiguration As IConfiguration

End Interface
