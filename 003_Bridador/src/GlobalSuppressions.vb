Imports System.Diagnostics.CodeAnalysis

<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.MainForm", MessageId:="2")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.NamedSelection_Of_TItem_")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.NotifyNodeIDsChangedEventHandler")>

<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.NumberElementsChangedCallback")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.NumberNodesChangedCallback")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.SelectionChangedCallback")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.SelectionsChangedCallback")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.ModelTree")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.AnimateVariablePanel")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.AnimateColorAndTimePanel")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.LoadComponentEditor")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.LoadComponentEditorSimple")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.LoadComponentTimeListControl")>

<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.TitledRadioControl`1")>
<Assembly: SuppressMessage("Microsoft.Design", "CA1009:DeclareEventHandlersCorrectly", Scope:="type", Target:="Bridador.NonFatal")>

<Assembly: SuppressMessage("Microsoft.Design", "CA1913:DelegateSignaturesShouldBeCLSCompliant", Scope:="namespace", Target:="Bridador")>
