Imports galvolin.common.ramain
Imports System.Drawing
Imports galvolin.common.contracts
Imports System.IO


' -- implement this interface for all files which can be combined into a pdf document --


Public Interface IPreviewRenderer

#Region "Rendering"

  'returns the number of pages of this file
  ReadOnly Property CountPages As Integer

  ''' <summary>
  ''' GetPageSizePoints gives the page size in points (1/72 inch), which lets the caller size
  ''' destinationRectangle to the page's aspect ratio.
  ''' </summary>
  Sub RenderPage(page As Integer, graphics As Graphics, destinationRectangle As Rectangle)
  'gets the pageSize in Points
  Function GetPageSizePoints(page As Integer) As Size

#End Region

  Property Filename As String
  Function GetFactory() As IPreviewRendererFactory
  Sub ReleaseInstance()

  ''' <summary>
  ''' Kapselt den entsprechenden Namen und die Tiefe der Datei, die z.Bsp. in eine Mail "eingebettet" ist.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Event ExtractFile(sender As Object, e As ExtractedFilesEventArgs)

#Region "RAPreview"

  ''' <summary>
  ''' This region holds the members for editing in the preview: loading, rotating pages and saving
  ''' when Changed reports edits.
  ''' </summary>
  Sub LoadFile()
  ReadOnly Property SupportsRotation As Boolean
  Sub RotatePage(page As Integer, clockWise As Boolean)
  ReadOnly Property Changed As Boolean
  Function SaveChangedFile(path As String) As String

#End Region


End Interface
