Imports <xmlns:ome="http://www.openmicroscopy.org/Schemas/OME/2016-06">
Imports BitMiracle.LibTiff.Classic
Imports libtiffconv
Imports Xunit

' The converter's state is shared, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Converts scan XML files that the tests write, and reads the OME-TIFF files back.
''' </summary>
Public Class ConverterTests

	''' <summary>
	''' Each test gets its own empty folder under the temp path, named by a GUID, so files left by
	''' one test are never found by another.
	''' </summary>
	Friend Shared Function NewFolder() As String
		Dim strFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
		Directory.CreateDirectory(strFolder)
		Return strFolder
	End Function

	''' <summary>
	''' A scan XML with a sequence of each type, each of two frames of two channels. The image of
	''' sequence s, frame f and channel c is named s_f_c.tif.
	''' </summary>
	Friend Shared Function ScanXML(ByVal ParamArray types() As String) As XElement
		' Select's second argument s counts sequences from zero, hence s + 1 in the names: the
		' second sequence's first frame, channel 2, is 2_1_2.tif.
		Return <PVScan>
				   <%= types.Select(Function(strType, s) <Sequence type=<%= strType %>>
													   <%= {1, 2}.Select(Function(f) <Frame>
																						 <%= {1, 2}.Select(Function(c) <File channel=<%= c %> channelName=<%= "Ch" & c %> filename=<%= (s + 1) & "_" & f & "_" & c & ".tif" %>/>) %>
																					 </Frame>) %>
												   </Sequence>) %>
			   </PVScan>
	End Function

	''' <summary>
	''' Writes the images that a scan XML lists, 3x2 pixels each; every pixel of the n-th holds n.
	''' </summary>
	Friend Shared Sub WriteImages(ByVal scan As XElement, ByVal strFolder As String, ByVal intBits As Integer)
		Dim intImage As Integer = 0
		' The descendant axis visits Files in document order, so in a two-sequence scan n runs 1
		' to 4 over the first sequence and 5 to 8 over the second.
		For Each file As XElement In scan...<File>
			intImage += 1
			Using image As Tiff = Tiff.Open(Path.Combine(strFolder, file.@filename), "w")
				image.SetField(TiffTag.IMAGEWIDTH, 3)
				image.SetField(TiffTag.IMAGELENGTH, 2)
				image.SetField(TiffTag.BITSPERSAMPLE, intBits)
				image.SetField(TiffTag.SAMPLESPERPIXEL, 1)
				image.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK)
				' ToArray runs the lambda at once, while intImage still holds n. A row has 3
				' pixels of intBits \ 8 bytes each, and only the first byte of each pixel is n: at
				' 16 bits the row is {n,0,n,0,n,0}, at 8 bits {n,n,n}.
				Dim row() As Byte = Enumerable.Range(0, 3 * intBits \ 8).Select(Function(i) CByte(IIf(i Mod (intBits \ 8) = 0, intImage, 0))).ToArray()
				image.WriteScanline(row, 0)
				image.WriteScanline(row, 1)
			End Using
		Next
	End Sub

	''' <summary>
	''' ConvertDirectory runs on the calling thread here, so both events fire before it returns. The
	''' handlers are removed afterwards because the events are shared and would still be called in
	''' later tests. The result is the number of ConversionComplete raises.
	''' </summary>
	Private Shared Function Convert(ByVal strFolder As String, ByVal started As List(Of String)) As Integer
		Dim intCompleted As Integer = 0
		Dim onStarted As EventHandler = Sub(sender, e) started.Add(pv2ometiff.CurrentXMLFile() & " " & pv2ometiff.CurrentSequence() & "/" & pv2ometiff.CurrentXMLNumSequences() & ": " & pv2ometiff.SequenceNumImages())
		Dim onComplete As EventHandler = Sub(sender, e) intCompleted += 1

		AddHandler pv2ometiff.SequenceStarted, onStarted
		AddHandler pv2ometiff.ConversionComplete, onComplete
		pv2ometiff.SetStartingDirectory(strFolder)
		pv2ometiff.ConvertDirectory()
		RemoveHandler pv2ometiff.SequenceStarted, onStarted
		RemoveHandler pv2ometiff.ConversionComplete, onComplete
		Return intCompleted
	End Function

	<Fact>
	Public Sub ConvertDirectory_WritesOneOMETIFFPerSequence()
		' The scan sits in a subfolder and its parent is converted, so the XML is found only
		' through the recursive search.
		Dim strFolder As String = Path.Combine(NewFolder(), "run1")
		Dim scan As XElement = ScanXML("ZSeries", "TSeries Timed Element")
		Dim started As New List(Of String)

		Directory.CreateDirectory(strFolder)
		scan.Save(Path.Combine(strFolder, "scan.xml"))
		WriteImages(scan, strFolder, 16)

		Assert.Equal(1, Convert(Path.GetDirectoryName(strFolder), started))
		Assert.Equal({"scan.xml 1/2: 4", "scan.xml 2/2: 4"}, started)
		Assert.Equal(1, pv2ometiff.XMLFilesProcessed)
		Assert.Equal(8, pv2ometiff.ImagesConvertedTotal)

		For intSequence As Integer = 1 To 2
			Using ome As Tiff = Tiff.Open(Path.Combine(strFolder, "scan_Sequence" & intSequence & ".ome.tif"), "r")
				Dim pixels As XElement = XElement.Parse(ome.GetField(TiffTag.IMAGEDESCRIPTION)(0).ToString()).<ome:Image>.<ome:Pixels>.Single()
				Dim sizes As String = String.Join(" ", {pixels.@DimensionOrder, pixels.@Type, pixels.@SizeX, pixels.@SizeY, pixels.@SizeC, pixels.@SizeZ, pixels.@SizeT})

				' Sequence 1's type contains ZSeries, so its two frames are Z planes (SizeZ 2,
				' SizeT 1), while the TSeries sequence puts them on T. SizeC is the 2 Files of the
				' first frame.
				Assert.Equal(IIf(intSequence = 1, "XYCZT uint16 3 2 2 2 1", "XYCZT uint16 3 2 2 1 2"), sizes)
				Assert.Equal({"Ch1", "Ch2"}, pixels.<ome:Channel>.Select(Function(channel) channel.@Name))
				Assert.Equal("4", pixels.<ome:TiffData>.@PlaneCount)
				Assert.Equal(4, ome.NumberOfDirectories())

				For intPage As Short = 0 To 3
					Dim buffer(5) As Byte
					' Pages follow the Files in order, so page p of sequence s holds image (s - 1)
					' * 4 + p + 1. For example, sequence 2's page 0 holds 5.
					Dim bytImage As Byte = (intSequence - 1) * 4 + intPage + 1
					ome.SetDirectory(intPage)
					ome.ReadScanline(buffer, 1)
					Assert.Equal({bytImage, 0, bytImage, 0, bytImage, 0}, buffer)
				Next
			End Using
		Next
	End Sub

	<Fact>
	Public Sub ConvertDirectory_CountsOnlyScanXMLsWhoseImagesAllConvert()
		Dim strFolder As String = NewFolder()
		Dim scan As XElement = ScanXML("ZSeries")

		Assert.False(pv2ometiff.SetStartingDirectory(Path.Combine(strFolder, "missing")))
		' A missing folder still ends with one ConversionComplete, and nothing is counted.
		Assert.Equal(1, Convert(Path.Combine(strFolder, "missing"), New List(Of String)))
		Assert.Equal(0, pv2ometiff.XMLFilesProcessed)

		' settings.xml has another root and is skipped, broken.xml does not parse, and neither is
		' counted.
		File.WriteAllText(Path.Combine(strFolder, "settings.xml"), "<Settings/>")
		File.WriteAllText(Path.Combine(strFolder, "broken.xml"), "<PVScan>")
		scan.Save(Path.Combine(strFolder, "good.xml"))
		WriteImages(scan, strFolder, 8)
		' Its second sequence lists images 2_f_c.tif, which are missing.
		ScanXML("ZSeries", "ZSeries").Save(Path.Combine(strFolder, "lacking.xml"))

		Assert.Equal(1, Convert(strFolder, New List(Of String)))
		Assert.Equal(1, pv2ometiff.XMLFilesProcessed)
		' lacking.xml's first sequence finds good.xml's images, since both use the names
		' 1_f_c.tif, but its second sequence fails, so only good.xml's 4 images count.
		Assert.Equal(4, pv2ometiff.ImagesConvertedTotal)
	End Sub

End Class
