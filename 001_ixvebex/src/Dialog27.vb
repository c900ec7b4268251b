Imports System.Xml

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Dialog27
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These are public fields, not properties, so other code can read or replace them directly and
    ''' no check runs when they are assigned.
    ''' </summary>
    Public myTr As proces.oTr
    Public myFa As proces.oFa


    ' XML nodes
    Dim rt As XmlNode
    ''' <summary>
    ''' XPath cannot match namespaced elements by bare name, so it needs a manager that maps a
    ''' prefix to the namespace URI. Queries on a namespaced document without one find nothing.
    ''' </summary>
    Dim nsmgr As XmlNamespaceManager

    'Facturi collection

    'Runtime


    ''' <summary>
    ''' This is not WithEvents, so a Handles clause cannot bind to it. Handlers must be attached
    ''' with AddHandler, and removed with RemoveHandler to avoid duplicate firing if it is replaced.
    ''' </summary>
    Dim tt As Timer

End Class
