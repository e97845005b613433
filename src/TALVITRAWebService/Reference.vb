Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace TALVITRAWebService

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://JalviNix/TALVITRAWebService/")>  _
    Partial Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ' The central service's address is the setting FenmeRel_TALVITRAWebService_Service in
        ' FenmeRel.exe.config. It is read before the first proxy is made: under Mono, making one
        ' puts System.Web's configuration in place of the program's.
        Private Shared ReadOnly DefaultUrl As String = System.Configuration.ConfigurationManager.AppSettings("FenmeRel_TALVITRAWebService_Service")

        '''<remarks/>
        Public Sub New()
            ' The base constructor runs first and sets up the protocol defaults. Url is assigned
            ' only after it, so the configured address replaces whatever the base left. DefaultUrl
            ' is a shared field, so its initializer has already run once for the whole application
            ' domain before any instance constructor starts. Every later proxy reuses that one
            ' value without reading the configuration again.
            MyBase.New
            ' Url belongs to this instance, so a caller may point one proxy somewhere else without
            ' touching DefaultUrl or any other proxy. When the setting is absent, AppSettings
            ' returns Nothing and Url becomes Nothing. This constructor does not check for that
            ' case.
            Me.Url = DefaultUrl
        End Sub

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/GetCommand", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCommand(ByVal SiteID As Integer, ByVal Command As String) As String
            ' Invoke finds the web method by the name passed, which must match this function's own
            ' name so that the SoapDocumentMethod attribute above applies. It writes the array's
            ' items as child elements in the order given, so the array must follow the parameter
            ' list. The call blocks the calling thread until the reply arrives or the proxy's
            ' Timeout runs out. A SOAP fault from the server is raised as a SoapException rather
            ' than returned.
            Dim results() As Object = Me.Invoke("GetCommand", New Object() {SiteID, Command})
            ' Element 0 of the reply array carries the method's return value. The String cast
            ' keeps a missing reply as Nothing, so callers must check for Nothing before calling
            ' string members on the command text.
            Return CType(results(0),String)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/UpdateCommand", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateCommand(ByVal SiteID As Integer, ByVal ServerCmd As String) As Integer
            ' The request has the same shape as GetCommand, with the site number first and then
            ' one string. It goes to a different web method, and the reply is read as a number
            ' instead of text.
            Dim results() As Object = Me.Invoke("UpdateCommand", New Object() {SiteID, ServerCmd})
            ' With Option Strict Off this is a conversion done at run time. A boxed Integer passes
            ' through unchanged. A Long such as 3,000,000,000 would raise OverflowException,
            ' because it is above 2,147,483,647.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetSiteSettings", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetSiteSettings(ByVal SiteID As Integer, ByVal Data As String) As Integer
            ' The serializer escapes characters such as < and & when it writes Data, so callers
            ' pass plain text. Text that a caller had already escaped would arrive escaped twice.
            Dim results() As Object = Me.Invoke("SetSiteSettings", New Object() {SiteID, Data})
            ' The Integer reply is returned untouched. No value is turned into an exception here,
            ' so each caller decides what a given number means.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetNodeSettings5", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetNodeSettings5(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal Data As String) As Integer
            ' SiteID, ServerCmd and Data are written in this order under their own element names.
            ' ServerCmd and Data are both String, so swapping them at a call site still compiles
            ' but sends each value under the other's name.
            Dim results() As Object = Me.Invoke("SetNodeSettings5", New Object() {SiteID, ServerCmd, Data})
            ' If element 0 ever held a Double, this conversion would round to even: 2.5 gives 2
            ' and 3.5 gives 4.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetNodeSettings6", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetNodeSettings6(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal Data As String) As Integer
            ' Same parameter list and payload as SetNodeSettings5. Only the SOAPAction header and
            ' the wrapper element names differ, and that alone routes the call to a different web
            ' method.
            Dim results() As Object = Me.Invoke("SetNodeSettings6", New Object() {SiteID, ServerCmd, Data})
            ' A Nothing element gives 0 here, which looks the same to the caller as a real 0 sent
            ' by the server.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetServiceStatus", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetServiceStatus(ByVal SiteID As Integer, ByVal Data As String) As Integer
            ' Only two arguments, SiteID and Data, are sent. There is no ServerCmd element in this
            ' request.
            Dim results() As Object = Me.Invoke("SetServiceStatus", New Object() {SiteID, Data})
            ' Because Option Strict is off, a String element such as "7" would convert to 7. Text
            ' that is not a number would throw InvalidCastException instead.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetNodeStatus2", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetNodeStatus2(ByVal SiteID As Integer, ByVal ServerCmd As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte) As Integer
            ' The base64Binary attribute makes the serializer send Data as base64 text. For
            ' example, 300 bytes travel as 400 characters inside the request body.
            Dim results() As Object = Me.Invoke("SetNodeStatus2", New Object() {SiteID, ServerCmd, Data})
            ' If element 0 held a Boolean, True would convert to -1, the VB value of True as an
            ' Integer, not 1.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetNodeStatus3", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetNodeStatus3(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal Data As String) As Integer
            ' Takes the same SiteID and ServerCmd as SetNodeStatus2 but sends Data as a plain
            ' string element. No base64 encoding happens, and the text is escaped like any other
            ' XML content.
            Dim results() As Object = Me.Invoke("SetNodeStatus3", New Object() {SiteID, ServerCmd, Data})
            ' The number is returned as received. No range or sign is checked before it reaches
            ' the caller.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetNodeData1", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetNodeData1(ByVal SiteID As Integer, ByVal ServerCmd As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte) As Integer
            ' The bytes are base64 encoded as in SetNodeStatus2. Every 3 bytes become 4 characters
            ' and the last group is padded, so 10 bytes become 16 characters.
            Dim results() As Object = Me.Invoke("SetNodeData1", New Object() {SiteID, ServerCmd, Data})
            ' A reply value outside the Integer range throws OverflowException here rather than
            ' wrapping around to a negative number.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetNodeData3", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetNodeData3(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal Data As String) As Integer
            ' String counterpart of SetNodeData1, taking the same three arguments in the same
            ' order.
            Dim results() As Object = Me.Invoke("SetNodeData3", New Object() {SiteID, ServerCmd, Data})
            ' The Integer goes back unchanged. Whatever the server means by it is left for the
            ' caller to interpret.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetWTRNodeData", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetWTRNodeData(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal Data As String) As Integer
            ' Same three-argument shape as SetNodeData3. The SOAPAction and wrapper names alone
            ' decide which web method receives the call.
            Dim results() As Object = Me.Invoke("SetWTRNodeData", New Object() {SiteID, ServerCmd, Data})
            ' As in the other Integer methods, a missing value and a returned 0 both come back as
            ' 0.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetSMSRecipients1", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetSMSRecipients1(ByVal SiteID As Integer, ByVal Data As String) As Integer
            ' The recipients travel as one Data string. Any separators inside it are passed
            ' through untouched, since this method neither splits nor checks the text.
            Dim results() As Object = Me.Invoke("SetSMSRecipients1", New Object() {SiteID, Data})
            ' The reply is converted at run time, so a numeric string in element 0 would still
            ' yield its number.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetDiagnosticData1", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDiagnosticData1(ByVal SiteID As Integer, ByVal ServerCmd As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal Data() As Byte) As Integer
            ' The diagnostic bytes go out base64 encoded, as in SetNodeData1, so a large array
            ' grows by about a third on the wire.
            Dim results() As Object = Me.Invoke("SetDiagnosticData1", New Object() {SiteID, ServerCmd, Data})
            ' Element 0 is the only reply value read. Any later elements of the reply array are
            ' ignored.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/SetDiagnosticData3", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetDiagnosticData3(ByVal SiteID As Integer, ByVal ServerCmd As String, ByVal Data As String) As Integer
            ' String form of SetDiagnosticData1, with the same argument order and no base64 step.
            Dim results() As Object = Me.Invoke("SetDiagnosticData3", New Object() {SiteID, ServerCmd, Data})
            ' The Integer reply is handed back without any check on its value.
            Return CType(results(0),Integer)
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/Browse", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Browse(ByVal FilePath As String, ByVal FileExtension As FileExtensions) As FileInformation()
            ' The FileExtensions value is written by its member name, for example aspx, not by its
            ' number. Reordering the enum members leaves the request unchanged, while renaming a
            ' member changes what is sent.
            Dim results() As Object = Me.Invoke("Browse", New Object() {FilePath, FileExtension})
            ' The cast needs element 0 to be a FileInformation array or Nothing. Nothing is
            ' returned as is, so callers should check it before looping over the files.
            Return CType(results(0),FileInformation())
        End Function

        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://JalviNix/TALVITRAWebService/DownloadFile", RequestNamespace:="http://JalviNix/TALVITRAWebService/", ResponseNamespace:="http://JalviNix/TALVITRAWebService/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub DownloadFile(ByVal Files() As FileInformation, ByVal SiteID As Integer)
            ' This Sub ignores Invoke's reply array and returns nothing, but it still blocks until
            ' the server answers, and a SOAP fault still raises. Files comes before SiteID here,
            ' the reverse of the order the other methods use. Each element's FileContent, when
            ' set, goes into the same request as base64 text.
            Me.Invoke("DownloadFile", New Object() {Files, SiteID})
        End Sub
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://JalviNix/TALVITRAWebService/")>  _
    Public Enum FileExtensions

        '''<remarks/>
        htm

        '''<remarks/>
        html

        '''<remarks/>
        asp

        '''<remarks/>
        aspx

        '''<remarks/>
        jpg

        '''<remarks/>
        gif

        '''<remarks/>
        dll

        '''<remarks/>
        exe

        '''<remarks/>
        all
    End Enum
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.832"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://JalviNix/TALVITRAWebService/")>  _
    Partial Public Class FileInformation
        Inherits Object

        ''' <summary>
        ''' XmlSerializer reads and writes the public properties below, not these fields.
        ''' SerializableAttribute lets binary serialization use the fields directly, so both forms
        ''' must stay in step.
        ''' </summary>
        Private nameField As String

        ''' <summary>
        ''' Long holds sizes past Integer.MaxValue. A 3 GB file is 3,221,225,472 bytes, above
        ''' 2,147,483,647.
        ''' </summary>
        Private sizeField As Long

        ''' <summary>
        ''' The property name CreadedDate is the XML element name exchanged with the service.
        ''' Renaming it changes the element the serializer looks for, and the value would stop being
        ''' read from the response.
        ''' </summary>
        Private creadedDateField As Date

        ''' <summary>
        ''' Date is a value type, so a date the response leaves out stays at Date.MinValue rather
        ''' than Nothing. The same holds for the other two date fields.
        ''' </summary>
        Private lastModifiedField As Date

        ''' <summary>
        ''' Every field here is filled only by a setter or by the serializer. Nothing in the class
        ''' reads the file system or computes a value of its own.
        ''' </summary>
        Private lastAccessField As Date

        ''' <summary>
        ''' Strings pass through unchanged and are Nothing when the response has no element for
        ''' them.
        ''' </summary>
        Private fileTypeField As String

        ''' <summary>
        ''' No check is made on the text stored here: an empty string, a relative path or Nothing is
        ''' kept exactly as given.
        ''' </summary>
        Private fileLocationField As String

        ''' <summary>
        ''' This goes over the wire as base64 text, which is a third larger than the bytes: 3,000
        ''' bytes become 4,000 characters. A Nothing array writes no element, and a missing element
        ''' reads back as Nothing, so check for Nothing before using the content.
        ''' </summary>
        Private fileContentField() As Byte

        '''<remarks/>
        Public Property Name() As String
            Get
                ' Any rename of a property here also renames its XML element.
                Return Me.nameField
            End Get
            Set(ByVal value As String)
                ' The setter accepts any value, including Nothing or an empty string, and keeps
                ' that reference without trimming or checking it.
                Me.nameField = value
            End Set
        End Property

        '''<remarks/>
        Public Property Size() As Long
            Get
                ' Until a setter or the serializer assigns it, this returns 0. A size of 0
                ' therefore does not show by itself whether the file is empty or the size was
                ' never set.
                Return Me.sizeField
            End Get
            Set(ByVal value As Long)
                ' Negative numbers are accepted. Nothing here enforces that a size is zero or
                ' more.
                Me.sizeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property CreadedDate() As Date
            Get
                ' A date absent from the response comes back as Date.MinValue, so compare against
                ' that value before showing or sorting by it.
                Return Me.creadedDateField
            End Get
            Set(ByVal value As Date)
                Me.creadedDateField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LastModified() As Date
            Get
                ' Returned as stored. No time zone adjustment is made in this class.
                Return Me.lastModifiedField
            End Get
            Set(ByVal value As Date)
                Me.lastModifiedField = value
            End Set
        End Property

        '''<remarks/>
        Public Property LastAccess() As Date
            Get
                Return Me.lastAccessField
            End Get
            Set(ByVal value As Date)
                Me.lastAccessField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FileType() As String
            Get
                Return Me.fileTypeField
            End Get
            Set(ByVal value As String)
                Me.fileTypeField = value
            End Set
        End Property

        '''<remarks/>
        Public Property FileLocation() As String
            Get
                Return Me.fileLocationField
            End Get
            Set(ByVal value As String)
                Me.fileLocationField = value
            End Set
        End Property

        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property FileContent() As Byte()
            Get
                ' The same array instance is returned, so changes a caller makes to it change this
                ' object's content.
                Return Me.fileContentField
            End Get
            Set(ByVal value() As Byte)
                ' The caller's array reference is stored directly, so later changes the caller
                ' makes to that array also change this object's content. The getter above has the
                ' same effect in the other direction.
                Me.fileContentField = value
            End Set
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Holds the reply array handed to the constructor. Only element 0 is ever read, and
        ''' nothing in the class changes the array.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' Friend keeps construction inside this assembly, so outside code cannot create these
        ''' arguments itself.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' AsyncCompletedEventArgs keeps exception, cancelled and userState as its Error,
            ' Cancelled and UserState properties. RaiseExceptionIfNecessary reads these later,
            ' each time Result is read.
            MyBase.New(exception, cancelled, userState)
            ' This keeps a reference to the caller's array, not a copy, so later changes to that
            ' array show through Result.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' This check must run before results is indexed. A failed call then throws
                ' TargetInvocationException wrapping its Error, and a cancelled call throws
                ' InvalidOperationException. Reading results first could hand back a value from a
                ' call that never succeeded. The check repeats on every read of Result, so each
                ' read of a failed call throws again.
                Me.RaiseExceptionIfNecessary
                ' Element 0 holds the web method's return value. With Option Strict Off this CType
                ' converts from Object at run time, so a Nothing element reads as 0 rather than
                ' throwing.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeData3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        ''' <summary>
        ''' Same role as in SetNodeDataCompletedEventArgs: the reply array from the finished call,
        ''' read only at index 0.
        ''' </summary>
        Private results() As Object

        ''' <summary>
        ''' The four arguments arrive in the order results, exception, cancelled, userState. Only
        ''' the first is kept in this class; the other three go to the base class.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' userState is passed through unchanged, so a handler can tell which of several
            ' outstanding calls has finished by comparing it with the object it supplied.
            MyBase.New(exception, cancelled, userState)
            ' Error check before results(0), as in SetNodeDataCompletedEventArgs. A Nothing
            ' element reads as 0.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Must precede the index below, or a failed call would return a value.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetNodeData3.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetWTRNodeDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Nothing here checks the arguments; a Nothing or empty results array is stored as readily
        ''' as a full one.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Once the error check has passed, an empty array makes Result throw
            ' IndexOutOfRangeException, and a Nothing array makes it throw NullReferenceException.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Same ordering rule: throw for error or cancellation first, then convert element
                ' 0.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetWTRNodeData.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeData1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The array reference is stored as given; no copy is made here.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Runs before the conversion so an error or cancellation surfaces as an exception.
                Me.RaiseExceptionIfNecessary
                ' The result is an Integer, matching Service.SetNodeData1. Only that call's
                ' request carries base64 bytes, not its reply.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetServiceStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The stored reference stays the same for the life of this object, since nothing
            ' reassigns the field after construction.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' A Nothing element below reads as 0, so 0 can mean either a returned 0 or no
                ' value.
                Me.RaiseExceptionIfNecessary
                ' A Long element above 2,147,483,647 would throw OverflowException here instead of
                ' wrapping around.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetCPUStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' Error is stored exactly as passed. Result later throws a TargetInvocationException
            ' whose InnerException is this same exception object.
            MyBase.New(exception, cancelled, userState)
            ' The array kept here is the only source for Result, which returns the text in element
            ' 0.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Error check first, as in the Integer results.
                Me.RaiseExceptionIfNecessary
                ' A String result is not converted to a default, so Nothing stays Nothing and
                ' callers must allow for it.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class LogFilesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' cancelled and exception are independent inputs. The base class keeps both, even when
            ' both are set.
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Because Option Strict is off, the cast below would turn a non-string element
                ' into text, for example an Integer 5 into "5", rather than throw.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing for this String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetAlarmStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Cancellation counts even when Error is Nothing. A handler should test Cancelled
                ' before reading Result if it wants to avoid the exception.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing for this String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' If both an exception and cancelled are given, Result reports the exception, because the
        ''' base check looks at Error before Cancelled.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' The error check must come before results is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeStatus1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Same order as the other result wrappers: check, then index 0.
                Me.RaiseExceptionIfNecessary
                ' Each read of Result converts element 0 again. The value is not cached, so two
                ' reads give the same number only while the array is unchanged.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeStatus3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws for error or cancellation before any value is read.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetNodeStatus3.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeStatus2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Keep this ahead of the conversion below.
                Me.RaiseExceptionIfNecessary
                ' This matches Service.SetNodeStatus2. The byte payload of that call plays no part
                ' in the reply read here.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeSettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' The error check must precede reading element 0.
                Me.RaiseExceptionIfNecessary
                ' A boxed Short or Byte in element 0 widens to Integer without loss; only values
                ' outside the Integer range throw.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeSettings1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Same rule: surface failure before returning a value.
                Me.RaiseExceptionIfNecessary
                ' A String element such as "42" would convert to 42. One that is not a number
                ' would throw InvalidCastException.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeSettings3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The base constructor has already run by this point, so Error, Cancelled and
            ' UserState are in place before results is stored.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Check first. A Nothing element would otherwise read silently as 0.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeSettings4CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws on error or cancellation, on every read of Result.
                Me.RaiseExceptionIfNecessary
                ' With no error and no cancellation, the check does nothing and the conversion
                ' runs directly.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeSettings5CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Must run before results(0) is touched.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetNodeSettings5.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetNodeSettings6CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Error check first, as in every wrapper here.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetNodeSettings6.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetCommandCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' The reply of Service.GetCommand is text, so this wrapper's Result is a String rather
        ''' than an Integer.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Error check before the String is read.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing for this String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetSMSCommandCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' An empty string and Nothing differ here: only Nothing means element 0 held no
                ' value.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing for this String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class UpdateSMSCommandCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' The check must precede the Integer conversion below.
                Me.RaiseExceptionIfNecessary
                ' A Double in element 0 would round to even, so 2.5 would give 2.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class UpdateCommandCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Same order: check, then convert element 0.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.UpdateCommand.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetSiteSettingsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws for error or cancellation before returning.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetSiteSettings.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetSMSRecipientsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Keep this before the index below.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetSMSRecipients1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Error check first, so failure is not read as 0.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetSMSRecipients1.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class ResetDatabaseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Must run before the value is read.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class TestDatabaseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' The text is returned exactly as element 0 holds it; no trimming or parsing
                ' happens here.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing for this String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class UploadFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' Under Option Strict Off, a String "True" would convert to True, an Integer 0 to
                ' False and any other Integer to True.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element reads as False, so a missing value cannot be told apart from a
                ' returned False.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class BrowseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' The FileInformation objects inside are the same instances the reply array holds. A
            ' handler that edits them changes what every later read of Result sees.
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As FileInformation()
            Get
                ' The error check must come before the array is returned.
                Me.RaiseExceptionIfNecessary
                ' A Nothing element stays Nothing here rather than becoming an empty array, so
                ' check it before iterating. An element of any other type throws
                ' InvalidCastException.
                Return CType(Me.results(0),FileInformation())
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RequestSiteDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Check first, then convert element 0.
                Me.RaiseExceptionIfNecessary
                ' No value is stored apart from the array, so Result always reflects its current
                ' element 0.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RequestSiteDataForSiteIDCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws on error or cancellation before any value is read.
                Me.RaiseExceptionIfNecessary
                ' A value outside the Integer range in element 0 would throw OverflowException.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class RequestSiteData_NodeStatusCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Same ordering rule as the other wrappers.
                Me.RaiseExceptionIfNecessary
                ' The conversion happens only after the error check, so a failed call never
                ' reaches this line.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class GetActiveSiteIDListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Nothing is returned as Nothing, while a String element that is empty stays an
                ' empty string.
                Me.RaiseExceptionIfNecessary
                ' Nothing stays Nothing for this String result.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class IsServerBusyCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Error check first, so a failed call does not read as 0.
                Me.RaiseExceptionIfNecessary
                ' If element 0 held a Boolean, True would convert to -1, not 1, since that is how
                ' VB converts True to an Integer.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DeleteCommandCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Must precede reading results(0).
                Me.RaiseExceptionIfNecessary
                ' A Nothing element gives 0, the same number a server reply of 0 would give.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetDiagnosticData3CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Throws for error or cancellation before the conversion.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetDiagnosticData3.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class SetDiagnosticData1CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Keep this ahead of the index below.
                Me.RaiseExceptionIfNecessary
                ' The Integer type matches the return type of Service.SetDiagnosticData1.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Partial Public Class DeleteDuplicateDataCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        '''<remarks/>
        Public ReadOnly Property Result() As Integer
            Get
                ' Error check first. A Nothing element below would read as 0.
                Me.RaiseExceptionIfNecessary
                ' Like every Integer wrapper here, this converts element 0 at run time and throws
                ' OverflowException for values outside the Integer range.
                Return CType(Me.results(0),Integer)
            End Get
        End Property
    End Class

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub BrowseCompletedEventHandler(ByVal sender As Object, ByVal e As BrowseCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub DeleteCommandCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteCommandCompletedEventArgs)

    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.42")>  _
    Public Delegate Sub DeleteDuplicateDataCompletedEventHandler(ByVal sender As Object, ByVal e As DeleteDuplicateDataCompletedEventArgs)

End Namespace
