Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Module LibHex
	
	
	
	' Populated with ordinals to "00" through
	'   "FF" (little-endian to boost performance on Intel):
	Private m_psaHexPairs(0 To 255) As Integer
	Private m_fInit As Boolean ' Has LibHex been initialized.
	
	' "000102030405060708090A0B0C0D0E0F101112131415161718191A1B1C1... etc.:
	Private Const cstrHexPairs As String = "000102030405060708090A0B0C0D0E0F101112131415161718191A1B1C1D1E1F202122232425262728292A2B2C2D2E2F303132333435363738393A3B3C3D3E3F404142434445464748494A4B4C4D4E4F505152535455565758595A5B5C5D5E5F606162636465666768696A6B6C6D6E6F707172737475767778797A7B7C7D7E7F808182838485868788898A8B8C8D8E8F909192939495969798999A9B9C9D9E9FA0A1A2A3A4A5A6A7A8A9AAABACADAEAFB0B1B2B3B4B5B6B7B8B9BABBBCBDBEBFC0C1C2C3C4C5C6C7C8C9CACBCCCDCECFD0D1D2D3D4D5D6D7D8D9DADBDCDDDEDFE0E1E2E3E4E5E6E7E8E9EAEBECEDEEEFF0F1F2F3F4F5F6F7F8F9FAFBFCFDFEFF"
	
	' Convert a byte array to a string of hex pairs.
	Public Function BinToRtfHex(ByRef bytes() As Byte) As String
		
		' /////////////////////////////////////////////////////////////////////
		' The code below reinterprets the pointer to the source array in
		'   bytes, converting bytes to hex by looking up the bytes' ordinal
		'   values in an array of two-byte-short hex pairs (m_psaHexPairs).
		'
		' The lookup is performed on one memory assignment (since the two byte
		'   hex strings are stored as OLE Automation-compatible Strings). This
		'   way output as high as four bytes can by written at a time, which is
		'   very brisk.
		'
		' The output is composed in the String BinToRtfHex.
		'
		' Because BinToRtfHex makes direct reference to memory using pointers,
		'   it does not work in non-compiled environments.
		'
		' Input:  Byte array containing the binary string to convert.
		' Output: String of hex pairs.
		' \\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\\
		' Dimension variables:
		Dim lVarPtr As Integer ' Address of vbytes.
		Dim hpDest As Integer ' hp = huge (64k+) pointer.
		Dim vbytes As Integer ' -- pointer to the descriptor of the input array.
		
		Dim SafeArr1d As SAFEARRAY1D
		Dim SafeArrDest As SAFEARRAY1D
		
		' aHex is pointed at a hand-built descriptor over the result string, then cleared after
		' the loop.
		Dim aHex() As Integer
		
		SafeArrDest.Initialize()
		SafeArr1d.Initialize()
		
		'''''''''''''''''''''''''''''''''''''''''
		' Initialize:
		
		' Get the address of vbytes:
		lVarPtr = VarPtr(vbytes)
		
		' Copy the pointer to the array descriptor of bytes into vbytes.
		CopyMemory(lVarPtr, VarPtr(bytes, 0), 4)
		
		' Copy the array descriptor into the Safearray structure.
		CopyMemory(VarPtr(SafeArr1d), vbytes, Len(SafeArr1d))
		
		' Only one-dimensional arrays are supported:
		If SafeArr1d.cDims <> 1 Then
			' Throw application error:
			VB.Err.Raise(5)
		End If
		
		If SafeArr1d.Bounds(0).lLbound <> 0 Then
			' Offset 20 is the first bound's lower bound: 2+2+4+4+4 header bytes plus the 4-byte
			' element count. It is forced to 0 so bytes can be indexed from 0 below, and it must
			' be put back after the loop.
			CopyMemory(UnsignedAdd(vbytes, 20), VarPtr(0), 4) ' 5*4 == 20; LBound(1) = 0.
		End If
		
		' The lookup table is only initialized once.
		If Not m_fInit Then
			' The first time BinToRtfHex works, initialize the pair table.
			CopyMemory(VarPtr(m_psaHexPairs, 0), StrPtr(cstrHexPairs), LenB(cstrHexPairs))
			
			' LibHex has now been initialized.
			m_fInit = True
			
		End If
		
		' Set the length of the return value to twice that of the base string.
		BinToRtfHex = New String(Chr(0), SafeArr1d.Bounds(0).cElements * 2)
		
		' We want the address to the data part of the string.
		SafeArrDest.cbElements = 4 ' Number of bytes per element.
		SafeArrDest.cDims = 1 ' Number of dimensions
		' Each 4-byte element covers two 2-byte chars, so N bytes map to N elements over a string
		' of 2N chars.
		SafeArrDest.pvData = StrPtr(BinToRtfHex)
		SafeArrDest.Bounds(0).cElements = SafeArr1d.Bounds(0).cElements
		
		' Assign Hex value to the returned string.
		CopyMemory(VarPtr(aHex, 0), VarPtr(SafeArrDest), 4)
		
		' Fast interpolation of all bytes into long word chunks,
		'   using well-known pair values for hex strings.
		
		' Loop for each pair of hex digits in return value:
		hpDest = SafeArr1d.Bounds(0).cElements
		Do While hpDest <> 0
			hpDest = hpDest - 1
			' This counts down from the last index. An element holds one hex pair, so byte &H3A
			' writes the chars "3A" in a single store. Empty input leaves an empty string.
			aHex(hpDest) = m_psaHexPairs(bytes(hpDest))
		Loop

		' Unfix variant/array stack address:
		CopyMemory(VarPtr(aHex, 0), VarPtr(0), 4)
		
		' Unfix variant/array base offset:
		If SafeArr1d.Bounds(0).lLbound <> 0 Then
			' This restores the caller's lower bound and must run on every path that zeroed it.
			CopyMemory(UnsignedAdd(vbytes, 20), VarPtr(SafeArr1d.Bounds(0).lLbound), 4) ' 5*4 == 20; LBound(1) = 0.
		End If
		
	End Function
	
	' Adds an increment to an address, handling addresses across the sign bit.
	Private Function UnsignedAdd(ByRef start As Integer, ByRef Incr As Integer) As Integer
		If (start And &H80000000) <> 0 Then
			UnsignedAdd = start + Incr
		ElseIf (start Or &H80000000) < -Incr Then 
			UnsignedAdd = start + Incr
		Else
			UnsignedAdd = start + &H80000000 + (Incr + &H80000000)
		End If
	End Function
	
	
	' /*
	'  * FUNCTION: ArrayMemory()
	'  * This function determines the memory used by a multi-dimensional array.
	'  */
	
	Public Function ArrayMemory(ByVal arrPtr As Integer) As Integer
		
		' This is sized for up to 60 bounds. Only as many bounds as the first short of the
		' descriptor gives are copied in.
		Dim SafeArr1d As SAFEARRAY60D
		Dim lTemp As Integer
		Dim di As Integer
		Dim elementCount As Integer
		Dim cbFixed As Short
		
		SafeArr1d.Initialize()
		
		' Get the first integer pointed to by arrPtr.
		CopyMemory(VarPtr(lTemp), arrPtr, 4)
		
		' Get the first short of the SAFEARRAY table.
		CopyMemory(VarPtr(cbFixed), lTemp, Len(cbFixed))
		
		' Copy the fixed portion of the SafeArray structure.
		CopyMemory(VarPtr(SafeArr1d), lTemp, Len(SafeArr1d) - (8 * (60 - cbFixed)))
		
		' Determine the total number of array elements.
		elementCount = 1
		' The element total is the product of the dimension counts; any empty dimension makes it
		' 0. For example, a 3 x 4 array of 4-byte elements reports 48 + 16 + 2*8 = 80 bytes.
		For di = 0 To SafeArr1d.cDims - 1
			elementCount = elementCount * SafeArr1d.Bounds(di).cElements
		Next 
		
		' Determine the total amount of memory used for the array's data and meta information.
		ArrayMemory = (elementCount * SafeArr1d.cbElements) + (16 + (SafeArr1d.cDims * 8))
	End Function
	
	
	' /*
	'  * FUNCTION: ArrayAdd()
	'  * This function shows how you can modify the data
	'  * of a SAFEARRAY.
	'  */
	
	Public Sub ArrayAdd(ByRef arr() As Integer, ByVal increment As Integer)
		
		Dim ArrSize As SAFEARRAY1D
		Dim SafeArr1d As SAFEARRAY60D
		
		Dim i As Integer
		Dim lTemp As Integer
		Dim di As Integer
		Dim elementCount As Integer
		Dim cbFixed As Short
		Dim aTarget() As Integer
		
		ArrSize.Initialize()
		SafeArr1d.Initialize()
		
		' Get the pointer to the original SAFEARRAY table.
		CopyMemory(VarPtr(lTemp), VarPtr(arr, 0), 4)
		
		' Get the first short of the SAFEARRAY table.
		CopyMemory(VarPtr(cbFixed), lTemp, Len(cbFixed))
		
		' Copy the fixed portion of the original SafeArray structure.
		CopyMemory(VarPtr(SafeArr1d), lTemp, Len(SafeArr1d) - (8 * (60 - cbFixed)))
		
		' Determine the total number of array elements.
		elementCount = 1
		For di = 0 To SafeArr1d.cDims - 1
			elementCount = elementCount * SafeArr1d.Bounds(di).cElements
		Next 
		
		' OK, now that we have the complete SAFEARRAY information, let's
		' create a fake SAFEARRAY for the target integer array.
		ReDim aTarget(0)
		' A one-element array lends its descriptor, which is repointed at arr's data and sized to
		' the element total. This lets a multi-dimensional array be walked as one flat run.
		CopyMemory(VarPtr(lTemp), VarPtr(aTarget, 0), 4)
		
		CopyMemory(VarPtr(ArrSize), lTemp, Len(ArrSize))
		
		' Assign the data pointer of the original SAFEARRAY to the target.
		ArrSize.pvData = SafeArr1d.pvData
		ArrSize.Bounds(0).cElements = elementCount
		
		' Re-assign the array pointer.
		CopyMemory(VarPtr(aTarget, 0), VarPtr(ArrSize), 4)
		
		' Now change the values.
		Try
		For i = 0 To elementCount - 1
			' A sum past the Integer range stops with an overflow error, and elements before it
			' stay changed.
			aTarget(i) = aTarget(i) + increment
		Next 
		
		
		Finally
		' This puts aTarget's own descriptor back, so it no longer refers to arr's data when it is
		' released.
		CopyMemory(VarPtr(aTarget, 0), VarPtr(lTemp), 4)
		End Try
	End Sub
	
	' The following routine differs from the above by operating
	'   in string space, where each character is a 2 byte char,
	'   and can faistly easily be transmogrified into binary as multi-byte
	'   streams -- as opposed to hex strings where one byte maps to two
	'   chars.
	
	Public Sub BinToRtfHexBytes( _
		ByRef inBytes() As Byte, _
		ByRef outBytes() As Byte, _
		ByRef vbytes As Integer)
		
		' The table is kept across calls and built only once.
		Static mabHexPairs() As Byte
		Static m_fInitBytes As Boolean
		
		' Encode first 4 bits.
		' Encode second 4 bits.
		Dim i As Integer
		
		If Not m_fInitBytes Then
			' Narrowing to one byte per char puts the pair for byte n at indexes 2n and 2n+1, so
			' &H3A reads 116 and 117.
			mabHexPairs = modUpgradeFunctions.StrConv(cstrHexPairs, modUpgradeFunctions.Vb6StrConv.vbFromUnicode)
			m_fInitBytes = True ' Initialization done.
		End If
		
		' vbytes is the count to encode. inBytes needs at least vbytes entries and outBytes twice
		' that, and a count of 0 writes nothing.
		For i = 1 To vbytes
			
			' Each i results in two bytes out, so need to double index.
			'   Or subtract 1 and put on outBytes basis.
			outBytes((i - 1) * 2) = mabHexPairs(inBytes(i - 1) * 2)
			outBytes(((i - 1) * 2) + 1) = mabHexPairs(((inBytes(i - 1) * 2) + 1))
			
		Next 
	End Sub
	
	Private Structure SAFEARRAY2D
		Dim cDims As Short
		Dim fFeatures As Short
		Dim cbElements As Integer
		Dim cLocks As Integer
		Dim pvData As Integer
		<VBFixedArray(1)> Dim Bounds() As SAFEARRAYBOUND
		
		Public Sub Initialize()
			ReDim Bounds(1)
		End Sub
	End Structure
End Module
