Partial Public Class XmlSerializer

    Partial Private Class TimeFramesEnumerator

        ''' <summary>
        '''  Gets the current time frame: its TimeStamp, and its rows in Frames.
        ''' </summary>
        ''' <returns>
        '''  The current element in the collection
        ''' </returns>
        Private ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
            Get
                Dim timeFrameNode As Xml.XmlNode

                timeFrameNode = mSerializer.mTimeFramesNodes.Item(mIndex)

                mTimeStamp = New Date(Long.Parse(timeFrameNode.Attributes("TimeStamp").Value))

                mSerializer.mTFTable.Clear()
                Dim frameNode As Xml.XmlNode
                For Each frameNode In timeFrameNode.SelectNodes("Frames/Frame")
                    mSerializer.mTFTable.Rows.Add(GetFrameData(frameNode))
                Next

                Return Me
            End Get
        End Property

    End Class

End Class
