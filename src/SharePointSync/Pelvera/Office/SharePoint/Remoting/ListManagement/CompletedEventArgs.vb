Imports System.Xml

Namespace Pelvera.Office.SharePoint.Remoting.ListManagement

    ''' <summary>
    ''' It is one of the two String-typed classes in this file. Its Friend constructor keeps
    ''' creation inside this assembly and forwards all four values unchanged.
    ''' </summary>
    Public Class AddAttachmentCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed, like most classes here, so a handler reads the result with the XML DOM
    ''' rather than as a typed object.
    ''' </summary>
    Public Class AddDiscussionBoardItemCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has the same XmlNode shape as AddDiscussionBoardItemCompletedEventArgs. Only the class
    ''' name tells the two apart.
    ''' </summary>
    Public Class AddListCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result. The base receives results, error, cancel flag and user state in
    ''' the order the constructor got them.
    ''' </summary>
    Public Class AddListFromFeatureCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed. The constructor does no checking of its own and forwards its four
    ''' values as they come.
    ''' </summary>
    Public Class ApplyContentTypeToListCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is one of the three Boolean-typed classes here, together with CheckOutFile and
    ''' UndoCheckOut. Its result is a plain flag, not XML.
    ''' </summary>
    Public Class CheckInFileCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is Boolean-typed like CheckInFileCompletedEventArgs, so a handler reads a flag rather
    ''' than parsing a node.
    ''' </summary>
    Public Class CheckOutFileCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is String-typed, the only such class besides AddAttachmentCompletedEventArgs.
    ''' </summary>
    Public Class CreateContentTypeCompletedEventArgs : Inherits ResultCompletedEventArgs(Of String)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed and shares its shape with DeleteContentTypeXmlDocumentCompletedEventArgs
    ''' below.
    ''' </summary>
    Public Class DeleteContentTypeCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has the same base and type argument as DeleteContentTypeCompletedEventArgs. The two
    ''' differ only in name.
    ''' </summary>
    Public Class DeleteContentTypeXmlDocumentCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result. As with every class in this file, its Friend constructor cannot be
    ''' called from outside this assembly.
    ''' </summary>
    Public Class GetAttachmentCollectionCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result, forwarded in the same four-argument form
    ''' QueryService.OnQueryCompleted uses to build its own event args.
    ''' </summary>
    Public Class GetListCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' Its type argument is XmlNode, identical to GetListCompletedEventArgs.
    ''' </summary>
    Public Class GetListAndViewCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed and passes results, error, cancellation and user state to the base
    ''' unchanged.
    ''' </summary>
    Public Class GetListCollectionCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result, the same as its plural counterpart below.
    ''' </summary>
    Public Class GetListContentTypeCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed like GetListContentTypeCompletedEventArgs. The singular and plural
    ''' classes differ only in name.
    ''' </summary>
    Public Class GetListContentTypesCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result. The constructor stores nothing itself and leaves every value to
    ''' the base.
    ''' </summary>
    Public Class GetListItemChangesCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed like GetListItemChangesCompletedEventArgs, with the same forwarding
    ''' constructor.
    ''' </summary>
    Public Class GetListItemChangesSinceTokenCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result, so a handler walks the returned node to reach the items.
    ''' </summary>
    Public Class GetListItemsCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed, with all four constructor values forwarded in order.
    ''' </summary>
    Public Class GetVersionCollectionCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is the last of the three Boolean-typed classes and pairs with
    ''' CheckOutFileCompletedEventArgs.
    ''' </summary>
    Public Class UndoCheckOutCompletedEventArgs : Inherits ResultCompletedEventArgs(Of Boolean)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result and the same constructor shape as every other class here.
    ''' </summary>
    Public Class UpdateContentTypeCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed like UpdateContentTypeCompletedEventArgs. Only the name differs.
    ''' </summary>
    Public Class UpdateContentTypeXmlDocumentCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is XmlNode-typed. Its name is the plural form of UpdateContentTypeXmlDocument, yet the
    ''' base and type argument are the same.
    ''' </summary>
    Public Class UpdateContentTypesXmlDocumentCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It has an XmlNode result, forwarded unchanged along with the error and the cancel flag.
    ''' </summary>
    Public Class UpdateListCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

    ''' <summary>
    ''' It is the last class here. It is XmlNode-typed like UpdateListCompletedEventArgs, and its
    ''' constructor forwards all four values unchanged.
    ''' </summary>
    Public Class UpdateListItemsCompletedEventArgs : Inherits ResultCompletedEventArgs(Of XmlNode)
        Friend Sub New(ByVal results() As Object, ByVal exception As Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(results, exception, cancelled, userState)
        End Sub
    End Class

End Namespace
