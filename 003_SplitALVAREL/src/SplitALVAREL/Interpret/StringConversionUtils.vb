Imports System.Text
Imports LibExpeData

Namespace SplitALVAREL.Interpret

    ''' <summary>
    ''' Shared helpers that turn a tab-separated table, where each row carries an animal id, into a
    ''' table with one column per field and animal.
    ''' </summary>
    Public Class StringConversionUtils

        'converts a tab-seperated text representation of a settings profile to an easy to read table with animals as columns
        Public Shared Function RemoveAnimalIDColumn(tsv As String) As String

            'return the input unchanged for invalid input values
            If IsInvalidTSV(tsv) Then Return tsv

            'seperate string into a list of lines
            Dim splitTSV As List(Of String) = StringConversionUtils.SplitTSV(tsv)

            'seperate column names from the data and store seperately
            Dim columnNames As New List(Of String)
            ExtractColumnNames(splitTSV, columnNames)

            'get the index of the column named "Animal" (or similar)
            Dim animalIDColumnIndex As Integer = GetColumnIndex(columnNames, "Animal")

            'get a list of all animal ids (animal ids are assumed to be positive integers not equal to zero)
            Dim animalIDs As List(Of Integer) = GetAnimalIDs(splitTSV, animalIDColumnIndex)

            'seperate names of existing columns other than "Animal" from those that occur for each animal
            'only add animal id to new column names if the column name already exists for OTHER animals!!

            'create a new list of column names with data from multiple animals in the same column
            Dim newColumnNames As List(Of String) = CreateNewColumnNames(columnNames, animalIDs, animalIDColumnIndex)

            'trim all fully empty or null columns from the start and the end of the new columns
            TrimEmptyColumns(newColumnNames, columnNames, splitTSV, animalIDColumnIndex)

            'create new data storage row/columns array
            Dim newData(,) As String = AllocateNewData(splitTSV, newColumnNames)

            'first copy in all data columns that are not specific to one of the animals
            PopulateGenericData(splitTSV, newData, animalIDColumnIndex)

            'copy in all data from other columns
            PopulateAnimalData(splitTSV, columnNames, newData, newColumnNames, animalIDColumnIndex)

            'convert the result back to a string and return it to the caller
            Return ConvertDataToString(newColumnNames, newData)
        End Function

        ''' <summary>
        ''' Input counts as invalid when it is empty or when its first line (up to the first CR)
        ''' lacks "animal" in any letter case; invalid input is returned unchanged.
        ''' </summary>
        Private Shared Function IsInvalidTSV(tsv As String) As Boolean
            If String.IsNullOrEmpty(tsv) Then Return True
            If tsv.Split(ChrW(13))(0).ToLower.Contains("animal") = False Then Return True
            Return False
        End Function

        Private Shared Function SplitTSV(tsv As String) As List(Of String)
            ' Splits on CRLF only and drops empty lines, so a trailing line break adds no row.
            Return Strings.Split(tsv, vbCrLf).Where(Function(row As String) Not String.IsNullOrEmpty(row)).ToList
        End Function

        ''' <summary>
        ''' oldColumnNames must be ByRef because a new list is assigned to it. After this call,
        ''' index 0 of oldData is the first data row, not the header.
        ''' </summary>
        Private Shared Sub ExtractColumnNames(ByRef oldData As List(Of String), ByRef oldColumnNames As List(Of String))
            'read column names and put them in an array of strings
            oldColumnNames = Strings.Split(oldData(0), ChrW(9)).ToList

            'remove the column names from the list of data
            oldData.RemoveAt(0)
        End Sub

        Private Shared Function GetColumnIndex(ByRef columns As List(Of String), name As String) As Integer
            ' Exact, case-sensitive match; returns -1 when no column has that name.
            Return columns.IndexOf(name)
        End Function

        ''' <summary>
        ''' Returns distinct non-zero ids in order of first appearance; rows with fewer than four
        ''' fields are skipped.
        ''' </summary>
        Private Shared Function GetAnimalIDs(oldData As List(Of String), animalIDColumnIndex As Integer) As List(Of Integer)
            Dim animalIDs As New List(Of Integer)

            For Each row As String In oldData
                Dim d() As String = Strings.Split(row, ChrW(9))

                'ensure that the row contains at least animal id and id, sample start and sample end, ie. is not empty except for id
                If Not UBound(d) > 2 Then Continue For

                'ensure that the id is not empty and not 0 (untagged animals are 0 by standard)
                Dim animalID As Integer = d(animalIDColumnIndex)
                ' The implicit conversion above throws for an id field that is not a number,
                ' including an empty one.
                If animalID = 0 Then Continue For

                'ensure that the animal id has not yet been added
                If animalIDs.Contains(animalID) Then Continue For

                animalIDs.Add(animalID)
            Next

            Return animalIDs
        End Function

        Private Shared Function CreateNewColumnNames(oldColumnNames As List(Of String), animalIDs As List(Of Integer), animalIDColumnIndex As Integer) As List(Of String)
            ' Columns after the id column become per-animal fields, columns before it stay shared,
            ' and the id column itself is dropped. Example: "Time Sample Animal O2 CO2" with ids 1
            ' and 2 gives "Time Sample O2_1 O2_2 CO2_1 CO2_2".
            Dim columnNamesGeneric As List(Of String) = oldColumnNames.GetRange(animalIDColumnIndex + 1, oldColumnNames.Count - (animalIDColumnIndex + 1))

            Dim animalInformation As List(Of String) = oldColumnNames.GetRange(0, animalIDColumnIndex)
            Dim newColumnNames = New List(Of String)(animalInformation)

            Dim separator = "_"
            Dim animalIDStrings = animalIDs.ConvertAll(Function(ByVal i As Integer) i.ToString())
            Dim animalColumnNames As List(Of String) = CreateCombinedColumnNames(separator, columnNamesGeneric, animalIDStrings)

            newColumnNames.AddRange(animalColumnNames)

            Return newColumnNames
        End Function

        ''' <summary>
        ''' Walks backwards so that RemoveAt does not shift columns still to be visited. Only the
        ''' animal's first row is tested, and "." there counts as empty.
        ''' </summary>
        Private Shared Sub TrimEmptyColumns(ByRef newColumnNames As List(Of String), ByRef oldColumnNames As List(Of String), data As List(Of String), animalIDColumnIndex As Integer)
            For counter As Integer = newColumnNames.Count - 1 To 0 Step -1
                Dim animalID As Integer = GetAnimalIDFromColumnName(newColumnNames(counter))
                Dim columnName As String = GetColumnName(newColumnNames(counter))

                'if there is no associated animal, there cannot be any data from an animal in the channel, so skip this column
                If animalID < 0 Then Continue For

                'get the first row for the animal
                Dim firstRow As Integer = GetFirstRowForAnimalID(animalID, data, animalIDColumnIndex)

                'get the column names for the first row only
                Dim firstRowValues = data(firstRow).Split(ChrW(9))

                'check if the associated value is empty, and if it is, remove the column
                If firstRowValues(oldColumnNames.IndexOf(columnName)) = "." Then newColumnNames.RemoveAt(counter)
            Next
        End Sub

        ''' <summary>
        ''' The id is the text after the last "_"; any name containing "_" is read as per-animal, so
        ''' that last part must be numeric.
        ''' </summary>
        Private Shared Function GetAnimalIDFromColumnName(columnName As String) As Integer
            Dim splitName() As String = columnName.Split("_")

            'check if there is an animal id associated with the column
            If splitName.Count = 1 Then Return -1

            Return splitName.Last
        End Function

        ''' <summary>
        ''' Removes only the last segment, so field names containing "_" survive: "O2_raw_3" gives
        ''' "O2_raw".
        ''' </summary>
        Private Shared Function GetColumnName(columnName As String) As String
            Dim columnNames = columnName.Split("_").ToList

            'if there is no associated animal, just return the column name
            If columnNames.Count = 1 Then Return columnName

            'remove the animal id from the end of the list of column names
            columnNames.RemoveAt(columnNames.Count - 1)

            Return String.Join("_", columnNames)
        End Function

        ''' <summary>
        ''' Binary search that relies on rows being sorted ascending by animal id. Returns the index
        ''' of the id's first row, or -1 when it reaches either end without a match.
        ''' </summary>
        Private Shared Function GetFirstRowForAnimalID(animalID As Integer, data As List(Of String), animalIDColumnIndex As Integer) As Integer
            'use binary search to find the first occurace of the animal in the data set
            Dim jumpIndex As Integer = data.Count / 2
            ' The Double quotient is rounded to even when stored as Integer: 5 rows start at 2, 7
            ' rows at 4.
            Dim dataIndex As Integer = jumpIndex
            Dim result As Integer

            Do
                'adjust data index to keep it within the boundaries of the list
                If dataIndex < 0 Then dataIndex = 0
                If dataIndex > data.Count - 1 Then dataIndex = data.Count - 1

                ' Reaching the start, or the end with a smaller id there, stops the search, and only
                ' that end row is tested.
                If (dataIndex = 0) Or ((dataIndex = data.Count - 1) AndAlso (CInt(data(dataIndex).Split(ChrW(9))(animalIDColumnIndex)) < animalID)) Then
                    If CInt(data(dataIndex).Split(ChrW(9))(animalIDColumnIndex)) = animalID Then
                        result = dataIndex
                    Else
                        result = -1
                    End If

                    Exit Do
                End If


                Dim currentValue As Integer = CInt(data(dataIndex).Split(ChrW(9))(animalIDColumnIndex))
                Dim previousValue As Integer = CInt(data(dataIndex - 1).Split(ChrW(9))(animalIDColumnIndex))

                ' A row is the first for the id only when the row before it holds a different id.
                If (currentValue = animalID) And (previousValue <> animalID) Then
                    result = dataIndex

                    Exit Do
                End If

                'used for the end of the loop:
                jumpIndex = jumpIndex / 2
                ' The step halves on each pass but never drops below 1, so the search keeps moving
                ' one row at a time near the target.
                If jumpIndex < 1 Then jumpIndex = 1

                'used for the start of the loop
                If currentValue < animalID Then
                    dataIndex = dataIndex + jumpIndex
                ElseIf currentValue >= animalID Then
                    ' Also moves left on an equal id, because an equal row that is not the first
                    ' means the first lies earlier.
                    dataIndex = dataIndex - jumpIndex
                End If

            Loop

            Return result
        End Function

        'Allocate new data storage objects, and copy data to them
        'create two new lists of names: one with all column names that aren't animal-specific and that should be populated with the respective animal id at every row
        'and one with all column names that are animal-specific
        'these will populated later in the algorithm and be combined into a new list of names that is then used to add the values from the original list of column names
        'concatenate both lists of column names to create a new list of column names, which accounts for the presence of multiple animals in the same column
        Private Shared Function CreateCombinedColumnNames(separator As String, ParamArray listOfColumns() As List(Of String)) As List(Of String)
            'termination condition
            If listOfColumns.Count = 0 Then Return listOfColumns(0)

            'combination step
            Dim newColumnNames As New List(Of String)

            For Each element0 In listOfColumns(0)
                For Each element1 In listOfColumns(1)
                    newColumnNames.Add(element0 & separator & element1)
                Next
            Next


            'recursion step
            Dim columns(listOfColumns.Count - 2) As List(Of String)
            columns(0) = newColumnNames
            For counter As Integer = 2 To listOfColumns.Count - 1
                columns(counter - 1) = listOfColumns(counter)
            Next

            Return newColumnNames
        End Function

        ''' <summary>
        ''' The output row count is the number of rows whose field 1 (a fixed index, not the id
        ''' column) equals that of the first data row.
        ''' </summary>
        Private Shared Function AllocateNewData(oldData As List(Of String), newColumnNames As List(Of String)) As String(,)
            Dim i As Integer = CInt(oldData(0).Split(ChrW(9))(1))
            Dim numberOldDataRows As Integer = oldData.Where(Function(row As String) (Not String.IsNullOrEmpty(row)) AndAlso (CInt(row.Split(ChrW(9))(1)) = i)).Count
            Dim newData(numberOldDataRows - 1, newColumnNames.Count - 1) As String
            Return newData
        End Function

        ''' <summary>
        ''' Fills the shared output columns, from the fields before the id column of the leading rows
        ''' that share the first row's animal id; it stops at the first row with another id.
        ''' </summary>
        Private Shared Sub PopulateGenericData(oldData As List(Of String), newData(,) As String, animalIDColumnIndex As Integer)
            Dim currentAnimalID As Integer = CInt(oldData(0).Split(ChrW(9))(animalIDColumnIndex))

            For counter As Integer = 0 To newData.GetLength(0) - 1
                Dim d() As String = Strings.Split(oldData(counter), ChrW(9))
                Dim animalID As Integer = CInt(d(animalIDColumnIndex))

                'populate animal specific data if the row belongs to the same animal, otherwise don't, and finish the loop
                If animalID = currentAnimalID Then
                    For columnCounter As Integer = 0 To animalIDColumnIndex - 1
                        newData(counter, columnCounter) = d(columnCounter)
                    Next
                    Continue For
                End If

                Exit For
            Next
        End Sub

        ''' <summary>
        ''' Each animal's rows are written to output rows 0, 1, 2... again. The counter resets
        ''' whenever the id changes, so rows must be grouped by animal, and rows beyond the
        ''' allocated count are dropped.
        ''' </summary>
        Private Shared Sub PopulateAnimalData(oldData As List(Of String), oldColumnNames As List(Of String), newData(,) As String, newColumnNames As List(Of String), animalIDColumnIndex As Integer)
            Dim oldAnimalID As Integer = Integer.MinValue
            Dim newAnimalRowNumber As Integer = 0

            'copy data to the output buffer one row/column at a time
            For Each row As String In oldData
                Dim d() As String = Strings.Split(row, ChrW(9))

                'Check animal id for current row. If it has a different animal id than that of the previous row, reset the (insert) row number
                Dim animalID As Integer = d(animalIDColumnIndex)

                'set oldAnimalID to animalID if this is the first data row
                If oldAnimalID = Integer.MinValue Then oldAnimalID = animalID

                If animalID <> oldAnimalID Then
                    oldAnimalID = animalID
                    newAnimalRowNumber = 0
                End If

                'don't write the data if it's at the last column or if there are more data rows for one animal after AllocateNewData has already allocated memory
                If newAnimalRowNumber > newData.GetLength(0) - 1 Then Continue For

                'copy all animal specific data
                For columnCounter As Integer = animalIDColumnIndex + 1 To d.Count - 1
                    ' Fields under an empty header name are not copied.
                    If String.IsNullOrEmpty(oldColumnNames(columnCounter)) Then Continue For

                    ' Format with an empty pattern gives the same plain digits as the ToString
                    ' used to build the column names, so the lookup matches.
                    Dim newKey As String = oldColumnNames(columnCounter) & "_" & Format(animalID, "")
                    Dim newColumnIndex As Integer = newColumnNames.IndexOf(newKey)
                    If newColumnIndex < 0 Then Continue For 'skip the entire column if the index is -1, meaning that the column was trimmed earlier

                    newData(newAnimalRowNumber, newColumnIndex) = d(columnCounter)
                Next

                newAnimalRowNumber = newAnimalRowNumber + 1
            Next
        End Sub

        ''' <summary>
        ''' Every line, including the header, ends with a trailing separator before the CRLF; null
        ''' cells are written as empty text.
        ''' </summary>
        Private Shared Function ConvertDataToString(columnNames As List(Of String), data(,) As String, Optional separator As Char = ChrW(9)) As String
            Dim result As New StringBuilder
            'write column names
            result.Append(String.Join(separator, columnNames))
            result.Append(separator)
            result.Append(vbNewLine)

            For rowCounter = 0 To data.GetLength(0) - 1
                For colCounter = 0 To data.GetLength(1) - 1
                    result.Append(data(rowCounter, colCounter) & separator)
                Next
                result.Append(vbNewLine)
            Next

            Return result.ToString
        End Function

    End Class

End Namespace
