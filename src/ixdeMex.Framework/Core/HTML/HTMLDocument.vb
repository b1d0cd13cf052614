Option Explicit On
Option Strict Off
Imports System.Xml.Linq

Namespace Core.HTML
   Public Class HTMLDocument

      Private _Title As String
      Public Property Title() As String
         Get
            Return _Title
         End Get
         Set(ByVal value As String)
            _Title = value
         End Set
      End Property

      Private _Body As XElement
      Public Property Body() As XElement
         Get
            Return _Body
         End Get
         Set(ByVal value As XElement)
            _Body = value
         End Set
      End Property

      Private _Head As XElement
      Public Property Head() As XElement
         Get
            Return _Head
         End Get
         Set(ByVal value As XElement)
            _Head = value
         End Set
      End Property

      Protected Function CreateDocument() As XDocument
         Const xNamespace As String = "http://www.w3.org/1999/xhtml"

         Dim htmlDoc As XDocument

         Dim htmlElement As XElement
         ' Create a value for the HTML Root node
         htmlElement = New XElement(XName.Get("html", xNamespace))
         ' Add an xmlns attribute to the root element with a value that defines the XML namespace for this XML fragment. 
         ' Note that the attribute's name "xmlns" is a reserved word in XML and should not be used as a valid prefix.
         htmlElement.Add(New XAttribute(XName.Get("xmlns", ""), xNamespace))
         ' Add an xml:lang attribute to the root element 
         htmlElement.Add(New XAttribute(XName.Get("lang", "http://www.w3.org/XML/1998/namespace"), "en"))

         htmlElement.Add(New XElement(XName.Get("head", xNamespace),
                                      New XElement(XName.Get("title", xNamespace), Me.Title),
                                      Head
                                      )
                         )
         htmlElement.Add(New XElement(XName.Get("body", xNamespace),
                                      Body
                                      )
                         )

         htmlDoc = New XDocument(New XDocumentType("html", "-//W3C//DTD XHTML 1.1//EN", "http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd", Nothing), htmlElement)
         Return htmlDoc

      End Function

      Public Overridable Function XHTML() As XDocument
         Return CreateDocument()
      End Function

      Public Overridable Function Output() As String
         Return XHTML.ToString()
      End Function

   End Class
End Namespace
