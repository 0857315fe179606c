Imports System.IO
Imports System.IO.Packaging
Imports System.Windows.Xps.Packaging
Imports System.Xml

''' <summary>
''' Utility class that sets out some primitive functions that
''' could be integrated into the .NET frameworks XPS APIs.
''' </summary>
Public Class XPSProcessingUtilities

    ''' <summary>
    ''' Inspects the XPS file and reports how many pages it has
    ''' </summary>
    ''' <param name="xpsFile">The path to the XPS file to be inspected</param>
    ''' <returns>The number of pages in the XPS file</returns>
    ''' <remarks>As this method doesn't change the XPS file, we can pass
    ''' the file access in ReadOnly mode</remarks>
    Public Function getPageCount(ByVal xpsFile As String) As Integer
        Dim fixedDocumentReader As IXpsFixedDocumentReader

        Using xpsPackage As Package = Package.Open(xpsFile, FileMode.Open, FileAccess.Read)


            Dim xpsDocument As New XpsDocument(xpsPackage)
            Dim fixedDocumentSequenceReader As IXpsFixedDocumentSequenceReader = _
                xpsDocument.FixedDocumentSequenceReader

            ' An empty sequence throws instead of reporting zero pages.
            If fixedDocumentSequenceReader.FixedDocuments.Count = 0 Then
                Throw (New InvalidOperationException("The source XPS file does not contain any documents!!"))
            End If

            ' Only the first document of the sequence is counted, so pages in any later document
            ' are ignored.
            fixedDocumentReader = fixedDocumentSequenceReader.FixedDocuments(0)
            Return fixedDocumentReader.FixedPages.Count

        End Using
    End Function

    ''' <summary>
    ''' Removes a single page from the XPS file (Implemented by calling the buildNewXPSFile() method with
    ''' a set containing only the specified page number</summary>
    ''' <param name="xpsFile">The XPS file to change</param>
    ''' <param name="pageToRemove">The page number to remove</param>
    ''' <remarks>This method changes the file and so requires a read-write connection to the
    ''' underlying file</remarks>
    Public Sub RemovePageFromXpsFile(ByVal xpsFile As String, ByVal pageToRemove As Integer)
        ' A one-element set sent down the removal path.
        Dim pages(0) As Integer
        pages(0) = pageToRemove

        buildNewXPSFile(xpsFile, pages, True)
    End Sub

    ''' <summary>
    ''' Removes an array of pages from the XPS file (Implemented by calling the buildNewXPSFile() method with
    ''' the specified page numbers</summary>
    ''' <param name="xpsFile">The XPS file to change</param>
    ''' <param name="pagesToRemove">Array of page numbers to remove</param>
    ''' <remarks>This method changes the file and so requires a read-write connection to the
    ''' underlying file</remarks>
    Public Sub RemovePagesFromXpsFile(ByVal xpsFile As String, ByVal pagesToRemove() As Integer)

        buildNewXPSFile(xpsFile, pagesToRemove, True)


    End Sub

    ''' <summary>
    ''' Parameterises the call to build a new XPS file by specifying that only 
    ''' a set of pages should be kept.
    ''' </summary>
    ''' <param name="xpsFile">The file to be inspected and then amended</param>
    ''' <param name="pagesToKeep">An array containing the pages to be kept</param>
    ''' <remarks>We want to perform a RETAIN (rather than a REMOVE) on the 
    ''' XPS file so we need to set the flag to FALSE</remarks>
    Public Sub RetainPagesFromXpsFile(ByVal xpsFile As String, ByVal pagesToKeep() As Integer)

        buildNewXPSFile(xpsFile, pagesToKeep, False)


    End Sub

    ''' <summary>
    ''' This private method is passed in the file name of the file
    ''' to process and then an array containing either:
    ''' 1. The page numbers to KEEP (set pageRemoval to False)
    ''' 2. The page numbers to REMOVE (set pageRemoval to True)
    ''' </summary>
    ''' <param name="xpsFileToProcess">The file to be processed</param>
    ''' <param name="pageSet">An array of page numbers to either keep or remove</param>
    ''' <param name="pageRemoval">Boolean flag - True if we are removing pages,
    ''' False if we are retaining them</param>
    ''' <remarks>This method changes the file and so requires a read-write connection to the
    ''' underlying file</remarks>
    Private Sub buildNewXPSFile(ByVal xpsFileToProcess As String, _
                                ByVal pageSet() As Integer, _
                                ByVal pageRemoval As Boolean)

        ' Rewrites the first FixedDocument of the package in place, with pageSet holding 1-based
        ' page numbers. Pages left out are deleted, along with any resource that no surviving page
        ' still references.
        Dim fixedDocumentReader As IXpsFixedDocumentReader
        Dim packagePart As PackagePart

        Dim pageReferenceCollection As New Collection
        Dim resourceReferenceCollection As New Collection

        Using xpsPackage As Package = Package.Open(xpsFileToProcess, FileMode.Open, FileAccess.ReadWrite)

            Dim xpsDocument As New XpsDocument(xpsPackage)
            Dim fixedDocumentSequenceReader As IXpsFixedDocumentSequenceReader = _
                            xpsDocument.FixedDocumentSequenceReader

            If fixedDocumentSequenceReader.FixedDocuments.Count = 0 Then
                Throw (New InvalidOperationException("The source XPS file does not contain any documents!!"))
            End If

            fixedDocumentReader = fixedDocumentSequenceReader.FixedDocuments(0)

            ' The new page list is built in memory and written over the old FixedDocument part
            ' only after all deletions are done.
            Dim documentStream As New MemoryStream
            Using xw As New XmlTextWriter(documentStream, Text.Encoding.UTF8)
                xw.WriteStartDocument()
                xw.WriteStartElement("FixedDocument", "http://schemas.microsoft.com/xps/2005/06")

                ' pageCount is 1-based to match pageSet, while FixedPages is 0-based, hence the
                ' minus one.
                For pageCount As Integer = 1 To fixedDocumentReader.FixedPages.Count

                    Dim fixedPageReader As IXpsFixedPageReader = fixedDocumentReader.FixedPages(pageCount - 1)
                    If shouldThisPageBeExcluded(pageCount, pageSet, pageRemoval) = True Then

                        ' Relationships are read before DeletePart because they are removed
                        ' together with the part.
                        packagePart = xpsPackage.GetPart(fixedPageReader.Uri)

                        For Each referencedResource As PackageRelationship In packagePart.GetRelationships
                            Try
                                ' Keyed by target URI, so a resource shared by several removed
                                ' pages is stored once. The repeated Add throws and is ignored.
                                resourceReferenceCollection.Add(referencedResource.TargetUri, referencedResource.TargetUri.ToString, Nothing, Nothing)
                            Catch ex As ArgumentException
                                'some relationship with this uri has already been entered to the collection
                            End Try

                        Next

                        xpsPackage.DeletePart(fixedPageReader.Uri)
                    Else
                        ' Removal writes kept pages in their original order. Retain stores each
                        ' URI under its page number so pages can be emitted in pageSet order: {3,
                        ' 1} puts page 3 first.
                        If pageRemoval = True Then

                            xw.WriteStartElement("PageContent")
                            xw.WriteAttributeString("Source", fixedPageReader.Uri.ToString)
                            xw.WriteEndElement()
                        Else
                            pageReferenceCollection.Add(fixedPageReader.Uri.ToString, pageCount.ToString)
                        End If
                    End If
                Next

                If pageRemoval = False Then
                    'build an XPS file from our previously stored page references
                    For Each pageCount As Integer In pageSet
                        xw.WriteStartElement("PageContent")
                        xw.WriteAttributeString("Source", pageReferenceCollection.Item(pageCount.ToString).ToString)
                        xw.WriteEndElement()
                    Next
                End If


                ' Second pass: drop every resource a surviving page still references, so shared
                ' fonts and images are kept. Deleted pages make GetPart throw and are skipped.
                For pageCount As Integer = 1 To fixedDocumentReader.FixedPages.Count

                    Dim fixedPageReader As IXpsFixedPageReader = fixedDocumentReader.FixedPages(pageCount - 1)

                    Try
                        packagePart = xpsPackage.GetPart(fixedPageReader.Uri)

                        For Each referencedResource As PackageRelationship In packagePart.GetRelationships
                            For Each storedReference As Uri In resourceReferenceCollection
                                If storedReference = referencedResource.TargetUri Then
                                    resourceReferenceCollection.Remove(storedReference.ToString)
                                End If
                            Next
                        Next
                    Catch ex As InvalidOperationException
                        'The fixed package part for this document no longer exists
                        'Therefore nothing will be found and we can move on.
                    End Try
                Next

                ' Whatever remains was referenced only by removed pages.
                For Each storedReference As Uri In resourceReferenceCollection
                    Try
                        xpsPackage.DeletePart(storedReference)
                    Catch ex As ArgumentException
                        'sometimes references are relative as opposed
                        'to absolute.  Fix...
                        Dim relativeURI As String = storedReference.OriginalString.Substring(2)
                        ' For example, "../../Resources/f.odttf" loses its first two characters
                        ' and then each leading "/..", leaving "/Resources/f.odttf".
                        While relativeURI.StartsWith("/..")
                            relativeURI = relativeURI.Substring(3)
                        End While

                        xpsPackage.DeletePart(New Uri(relativeURI, UriKind.Relative))
                    End Try
                Next

                xw.WriteEndElement()
                xw.WriteEndDocument()

            End Using

            Dim bytes() As Byte = documentStream.ToArray
            packagePart = xpsPackage.GetPart(fixedDocumentReader.Uri)
            ' FileMode.Create truncates the old part, so nothing of the longer list survives. The
            ' change reaches the file when the package closes at End Using.
            Dim documentStreamToReplace As Stream = packagePart.GetStream(FileMode.Create)
            documentStreamToReplace.Write(bytes, 0, bytes.Length)


        End Using

    End Sub

    ''' <summary>
    ''' Function that takes in the current page count and an array
    ''' containing either:
    ''' 1) The page numbers that are to be removed/deleted from the file (pageRemoval set to true) or
    ''' 2) The page numbers that are to remain in the file (pageRemoval set to false)
    ''' </summary>
    Private Function shouldThisPageBeExcluded(ByVal currentPage As Integer, _
                                              ByVal pageSet() As Integer, _
                                              ByVal isPageRemoval As Boolean) As Boolean
        ' An empty set removes nothing in removal mode and excludes every page in retain mode.
        Dim found As Boolean = False
        For i As Integer = 0 To pageSet.Length - 1

            If pageSet(i) = currentPage Then
                found = True
                Exit For
            End If
        Next

        If isPageRemoval = True Then
            Return found
        Else
            Return Not found
        End If

    End Function

End Class
