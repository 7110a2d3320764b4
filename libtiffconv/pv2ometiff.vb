Imports BitMiracle.LibTiff.Classic

''' <summary>
''' Converts the scan XML files of a folder and its subfolders, with the TIFF images they
''' list, into one OME-TIFF file a sequence. The members are shared, and the events are raised
''' on the converting thread.
''' </summary>
Public Class pv2ometiff

	Public Shared Event SequenceStarted As EventHandler
	Public Shared Event ConversionComplete As EventHandler

	Private Shared strStartingDirectory As String
	Private Shared strCurrentXMLFile As String
	Private Shared intNumSequences, intCurrentSequence, intSequenceNumImages As Integer
	Private Shared intXMLFilesProcessed, intImagesConvertedTotal As Integer

	Public Shared Function SetStartingDirectory(ByVal strDirectory As String) As Boolean
		strStartingDirectory = strDirectory
		Return Directory.Exists(strDirectory)
	End Function

	Public Shared Function SequenceNumImages() As Integer
		Return intSequenceNumImages
	End Function

	Public Shared Function CurrentXMLFile() As String
		Return strCurrentXMLFile
	End Function

	Public Shared Function CurrentXMLNumSequences() As Integer
		Return intNumSequences
	End Function

	Public Shared Function CurrentSequence() As Integer
		Return intCurrentSequence
	End Function

	Public Shared Function XMLFilesProcessed() As Integer
		Return intXMLFilesProcessed
	End Function

	Public Shared Function ImagesConvertedTotal() As Integer
		Return intImagesConvertedTotal
	End Function

	''' <summary>
	''' The converting thread's body. No exception may leave it, since one there ends the program.
	''' </summary>
	Public Shared Sub ConvertDirectory()
		intXMLFilesProcessed = 0
		intImagesConvertedTotal = 0

		Try
			For Each strXMLPath As String In Directory.GetFiles(strStartingDirectory, "*.xml", SearchOption.AllDirectories)
				Try
					ConvertXML(strXMLPath)
				Catch ex As Exception
					' A file that does not parse or lists a missing or unreadable image is not
					' counted, and the next file is converted.
				End Try
			Next
		Catch ex As Exception
			' The folder could not be listed: nothing is converted.
		End Try

		RaiseEvent ConversionComplete(Nothing, EventArgs.Empty)
	End Sub

	Private Shared Sub ConvertXML(ByVal strXMLPath As String)
		Dim scan As XElement = XDocument.Load(strXMLPath).<PVScan>.FirstOrDefault()
		' An XML file with another root is not a scan XML.
		If scan Is Nothing Then Return

		Dim sequences As List(Of XElement) = scan.<Sequence>.ToList()
		Dim strFolder As String = Path.GetDirectoryName(strXMLPath)
		Dim strBase As String = Path.Combine(strFolder, Path.GetFileNameWithoutExtension(strXMLPath))

		strCurrentXMLFile = Path.GetFileName(strXMLPath)
		intNumSequences = sequences.Count

		For intSequence As Integer = 1 To intNumSequences
			Dim files As List(Of XElement) = sequences(intSequence - 1).<Frame>.<File>.ToList()

			intCurrentSequence = intSequence
			intSequenceNumImages = files.Count
			RaiseEvent SequenceStarted(Nothing, EventArgs.Empty)

			ConvertSequence(sequences(intSequence - 1), files, strFolder, strBase & "_Sequence" & intSequence & ".ome.tif")
		Next

		' Only a file whose sequences all converted is counted, with all of its images.
		intXMLFilesProcessed += 1
		intImagesConvertedTotal += scan.<Sequence>.<Frame>.<File>.Count()
	End Sub

	''' <summary>
	''' Writes the Files of a sequence as the pages of one OME-TIFF, frame by frame and channel
	''' by channel, with the OME-XML in the first page's ImageDescription.
	''' </summary>
	Private Shared Sub ConvertSequence(ByVal sequence As XElement, ByVal files As List(Of XElement), ByVal strFolder As String, ByVal strOutput As String)
		Dim frames As List(Of XElement) = sequence.<Frame>.ToList()
		Dim intPage As Integer = 0

		Using output As Tiff = Tiff.Open(strOutput, "w")
			For Each file As XElement In files
				Using input As Tiff = Tiff.Open(Path.Combine(strFolder, file.@filename), "r")
					If input Is Nothing Then Throw New IOException("Cannot read " & file.@filename)

					Dim intWidth As Integer = input.GetField(TiffTag.IMAGEWIDTH)(0).ToInt()
					Dim intHeight As Integer = input.GetField(TiffTag.IMAGELENGTH)(0).ToInt()
					Dim intBits As Integer = input.GetField(TiffTag.BITSPERSAMPLE)(0).ToInt()
					Dim buffer(input.ScanlineSize() - 1) As Byte

					If intPage = 0 Then
						Dim blnZSeries As Boolean = sequence.@type.Contains("ZSeries")
						Dim ome As XElement = _
						<OME xmlns="http://www.openmicroscopy.org/Schemas/OME/2016-06">
							<Image ID="Image:0" Name=<%= Path.GetFileName(strOutput) %>>
								<Pixels ID="Pixels:0" DimensionOrder="XYCZT" Type=<%= "uint" & intBits %>
									SizeX=<%= intWidth %> SizeY=<%= intHeight %> SizeC=<%= frames(0).<File>.Count %>
									SizeZ=<%= IIf(blnZSeries, frames.Count, 1) %> SizeT=<%= IIf(blnZSeries, 1, frames.Count) %>>
									<%= frames(0).<File>.Select(Function(channel, i) _
										<Channel xmlns="http://www.openmicroscopy.org/Schemas/OME/2016-06" ID=<%= "Channel:0:" & i %> Name=<%= channel.@channelName %> SamplesPerPixel="1"/>) %>
									<TiffData IFD="0" PlaneCount=<%= files.Count %>/>
								</Pixels>
							</Image>
						</OME>
						output.SetField(TiffTag.IMAGEDESCRIPTION, ome.ToString())
					End If

					output.SetField(TiffTag.IMAGEWIDTH, intWidth)
					output.SetField(TiffTag.IMAGELENGTH, intHeight)
					output.SetField(TiffTag.BITSPERSAMPLE, intBits)
					output.SetField(TiffTag.SAMPLESPERPIXEL, 1)
					output.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK)
					output.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG)
					output.SetField(TiffTag.ROWSPERSTRIP, intHeight)

					For intRow As Integer = 0 To intHeight - 1
						input.ReadScanline(buffer, intRow)
						output.WriteScanline(buffer, intRow)
					Next

					output.WriteDirectory()
					intPage += 1
				End Using
			Next
		End Using
	End Sub

End Class
