Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsInvoke
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Partial Public Class DataTable
        Inherits System.Data.DataTable
        Implements System.Xml.Serialization.IXmlSerializable
        
        ''' <summary>
        ''' Parameterless constructor lets XmlSerializer create the table when it reads a web
        ''' service response.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Forwards the serialization info unchanged, so runtime deserialization rebuilds the base
        ''' table's state.
        ''' </summary>
        Protected Sub New(ByVal si As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(si, context)
        End Sub
        
        ''' <summary>
        ''' The three explicit IXmlSerializable members forward to the table's own ReadXml,
        ''' GetSchema and WriteXml, so the serializer reads and writes the table in DataTable's XML
        ''' format instead of reflecting over its public properties.
        ''' </summary>
        Private Sub System_Xml_Serialization_IXmlSerializable_ReadXml(ByVal reader As System.Xml.XmlReader) Implements System.Xml.Serialization.IXmlSerializable.ReadXml
            Me.ReadXml(reader)
        End Sub
        
        Private Function System_Xml_Serialization_IXmlSerializable_GetSchema() As System.Xml.Schema.XmlSchema Implements System.Xml.Serialization.IXmlSerializable.GetSchema
            Return Me.GetSchema
        End Function
        
        Private Sub System_Xml_Serialization_IXmlSerializable_WriteXml(ByVal writer As System.Xml.XmlWriter) Implements System.Xml.Serialization.IXmlSerializable.WriteXml
            Me.WriteXml(writer)
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0"),  _
     System.Serializable(),  _
     System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")>  _
    Partial Public Class DataSet
        Inherits System.Data.DataSet
        
        ''' <summary>
        ''' Parameterless constructor for XmlSerializer and for callers building an empty set.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Protected Sub New(ByVal si As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            ' Passes False as constructSchema, so the base constructor restores the set's state
            ' from the serialized data without building its schema here.
            MyBase.New(si, context, false)
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrvCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrvCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_DataSetCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_DataSetCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_DataTableCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_DataTableCompletedEventArgs)
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3761.0")>  _
    Public Delegate Sub invokeSrv_SessionCompletedEventHandler(ByVal sender As Object, ByVal e As invokeSrv_SessionCompletedEventArgs)
End Namespace
