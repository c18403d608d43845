Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace SmartUpdate

    ''' <summary>
    ''' The XmlType namespace has to match the namespace in the XML being read or written, or
    ''' XmlSerializer will not map these elements onto the properties.
    ''' </summary>
    <System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.ComponentModel.DesignerCategoryAttribute("code")>
    Public Class ContextData

        ''' <summary>
        ''' Travels inside the context object, so one serialized payload can carry both the request
        ''' settings and the outcome.
        ''' </summary>
        Public Property ResultData As ResultData
        Public Property LoginID As String
        Public Property OfficeName As String
        Public Property Password As String
        Public Property Local As LocalData
        Public Property Web As WebData
        Public Property FTP As FTPData

    End Class

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>
    Public Class ResultData

        ''' <summary>
        ''' The outcome flag sits beside ErrCode and ErrMessage, so callers test it first and read
        ''' the two strings for the failure details.
        ''' </summary>
        Public Property IsSuccess As Boolean
        Public Property ErrCode As String
        Public Property ErrMessage As String
    End Class

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>
    Public Class ResultDataSetCloud

        ''' <summary>
        ''' Holds the same status-plus-DataSet pair as ResultDataSet; the only addition is HTMLPath.
        ''' </summary>
        Public Property ResultData As ResultData
        Public Property Ds As DataSet
        Public Property HTMLPath As String

    End Class

    <System.SerializableAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>
    Public Class ResultDataSet

        Public Property ResultData As ResultData
        Public Property Ds As DataSet

    End Class

    <System.SerializableAttribute(),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>
    Public Class FTPData

        Public Property FTPPath As String
        Public Property UserID As String
        Public Property Password As String
        ''' <summary>
        ''' The two Integer settings serialize as 0 when left unset, because they are value types.
        ''' </summary>
        Public Property buffer As Integer
        Public Property AutoDownloadSleepTime As Integer

    End Class

    <System.SerializableAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>
    Public Class WebData
        Public Property HTMLPath As String
        Public Property AuthTicket As String
    End Class

    <System.SerializableAttribute(),
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/"),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34230"),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Diagnostics.DebuggerStepThroughAttribute()>
    Public Class LocalData

        ''' <summary>
        ''' LocalData holds only this flag, which is serialized with the rest of the context.
        ''' </summary>
        Public Property TestMode As Boolean
    End Class

End Namespace
