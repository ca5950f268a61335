/*
 * Reads the outlining (hidden) regions of a document open in Visual Studio and returns them as
 * Outline records keyed by one-based start line. GetOutlinedRegions stores the DTE2 it receives in
 * a field, and the private helpers cast that field to an OLE service provider to reach the running
 * document table and the hidden text manager. The file name is resolved through the running
 * document table to an IVsTextLines buffer, and a hidden text session is obtained for that buffer.
 * Regions over the whole-document span are then enumerated one at a time, so GetOutlinedRegions
 * must set dte before any helper runs.
 */
using System;


using System.Collections;

using Microsoft.VisualStudio.TextManager.Interop;

using System.Runtime.InteropServices;

using Microsoft.VisualStudio.OLE.Interop;

using IServiceProvider = Microsoft.VisualStudio.OLE.Interop.IServiceProvider;

using Microsoft.VisualStudio.Shell.Interop;


using EnvDTE80;



namespace OutlinesSupport {
    public class Outlines {

        /// <summary>
        /// HRESULT values that COM return codes are compared against.
        /// </summary>
        const int S_FALSE = 1;

        const int S_OK    = 0;

		/// <summary>
		/// Assigned only in GetOutlinedRegions; while it is null, the cast in GetOleServiceProvider
		/// yields null and every service lookup returns null.
		/// </summary>
		DTE2 dte;
        /// <summary>
        /// Passed as the cookie argument to EnumHiddenRegions.
        /// </summary>
        int HiddenRegionCookie = 25;

		public Outlines() { }


		public TextSpan GetDocumentSpan(IVsTextLines textLines) {

			TextSpan textSpan = new TextSpan();

			textSpan.iStartIndex = textSpan.iStartLine = 0;

			textLines.GetLastLineIndex(out textSpan.iEndLine, out textSpan.iEndIndex);

			return textSpan;

		}



		#region VS Required IServiceProvider Helpers



		private Microsoft.VisualStudio.OLE.Interop.IServiceProvider

        GetOleServiceProvider() {

            return (Microsoft.VisualStudio.OLE.Interop.IServiceProvider) this.dte;

        }



        /// <summary>
        /// Returns null when there is no provider, when the HRESULT is not S_OK, or when the
        /// returned pointer is zero.
        /// </summary>
        private object QueryService(Guid serviceId, Guid interfaceId) {

            // Get the OLE IServiceProvider

            Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider =

               GetOleServiceProvider();



            if (serviceProvider == null) return null;



            // Request the service from the IServiceProvider

            IntPtr service;

            int result = serviceProvider.QueryService(ref serviceId, ref interfaceId, out service);

            if (result != S_OK || service == IntPtr.Zero) return null;



            // Convert the pointer to a known interface

            try {

                // The runtime callable wrapper holds its own reference, so the raw reference from
                // QueryService is released in the finally block whether or not the conversion
                // succeeds.
                return Marshal.GetObjectForIUnknown(service);

            }

            finally {

                Marshal.Release(service);

            }

        }



        /// <summary>
        /// Uses the GUID attributes of the managed interop types to call the GUID overload; a null
        /// type gives null.
        /// </summary>
        private object QueryService(Type serviceType, Type interfaceType) {



            if (serviceType == null || interfaceType == null) return null;



            return QueryService(serviceType.GUID, interfaceType.GUID);

        }



        private IVsRunningDocumentTable GetRunningDocumentTable() {

            // Get the running document table

            return QueryService(typeof(SVsRunningDocumentTable),

                                typeof(IVsRunningDocumentTable))

                       as IVsRunningDocumentTable;

        }



        private IVsHiddenTextManager GetHiddenTextManager() {

            // Get the hidden text manager

            return QueryService(typeof(SVsTextManager),

                                typeof(IVsHiddenTextManager))

                       as IVsHiddenTextManager;
        }

        private IVsTextLines GetTextLines(string filename)
        {
            // Get the document in the running document table

            IVsRunningDocumentTable documents = GetRunningDocumentTable();
            if (documents == null) return null;

            IVsHierarchy hierarchy;
            uint itemId, count;
            IntPtr docData;
            // RDT_NoLock means no lock is taken on the document, so only the docData pointer needs
            // releasing.
            int result = documents.FindAndLockDocument((uint)_VSRDTFLAGS.RDT_NoLock, filename,
                                                       out hierarchy, out itemId, out docData, out count);

            if (result != S_OK || docData == IntPtr.Zero) return null;



            try
            {
                // Convert it to an object

                object pData = Marshal.GetObjectForIUnknown(docData);

                if (pData == null) return null;



                // First see if the object is an IVsTextLines object

                IVsTextLines textLines = pData as IVsTextLines;



                // Document data may be the text buffer itself or an object that provides one; any
                // other kind yields null.
                if (textLines == null)
                {
                    // If not see if it is an IVsTextBufferProvider
                    // which will have an IVsTextLines implementation

                    IVsTextBufferProvider textProv =
                         pData as IVsTextBufferProvider;



                    if (textProv != null)
                    {
                        result = textProv.GetTextBuffer(out textLines);
                        // A failed GetTextBuffer discards whatever was written to textLines.
                        if (result != S_OK) textLines = null;
                    }
                }

                return textLines;
            }

            finally



            {

                // Runs on every path after a non-zero docData, including the early null return.
                Marshal.Release(docData);

            }

        }

        /// <summary>
        /// Returns null if the buffer, the manager or the session cannot be obtained.
        /// </summary>
        private IVsHiddenTextSession GetHiddenTextSession(string filename)
        {

            // Get the text lines for the document
            IVsTextLines textLines = GetTextLines(filename);
            if (textLines == null) return null;

            // Get the hidden text manager

            IVsHiddenTextManager hiddenTextManager = GetHiddenTextManager();
            if (hiddenTextManager == null) return null;

            // Get or create a hidden text session

            IVsHiddenTextSession session;

            int result = hiddenTextManager.GetHiddenTextSession(textLines, out session);

            if (result != S_OK) return null;



            return session;
        }

        #endregion VS Required IServiceProvider Helpers



		#region Public functions

        /// <summary>
        /// Returns an empty list when the services or the session are unavailable; the dte argument
        /// replaces the field before any helper is called.
        /// </summary>
        public virtual SortedList GetOutlinedRegions(string Filename, DTE2 dte)
        {
            SortedList outlines = new SortedList();

            this.dte = dte;

            // Get the hidden text manager
            IVsHiddenTextManager hiddenTextManager = GetHiddenTextManager();
            if (hiddenTextManager == null) return outlines;

            // Get or create a hidden text session
            IVsHiddenTextSession session = GetHiddenTextSession(Filename);
            if (session == null) return outlines;

            // Get hidden regions for the document
            IVsEnumHiddenRegions textEnum;
            TextSpan[] textSpan = new TextSpan[1];
            // Looks up the buffer again, which is needed both for the document span and for
            // reading line text.
            IVsTextLines textLines = GetTextLines(Filename);

            textSpan[0] = GetDocumentSpan(textLines);

            int result = session.EnumHiddenRegions(0, (IntPtr)HiddenRegionCookie, textSpan, out textEnum);

            uint fetched;
            IVsHiddenRegion[] regions = new IVsHiddenRegion[1];
            // Fetches one region per call into a single-element array; the loop ends when Next
            // returns anything other than S_OK or fetches nothing.
            while (textEnum.Next(1, regions, out fetched) == S_OK && fetched == 1)
            {
                result = regions[0].GetSpan(textSpan);
                if (result == S_OK)
                {
                        TextSpan region = textSpan[0];
                        if (regions[0].IsValid() == S_OK)
                        {
                            Outline outline = new Outline();

                            outline.StartLine = region.iStartLine + 1;
                            outline.EndLine = region.iEndLine + 1;

                            outline.StartLineOffset = region.iStartIndex;
                            outline.EndLineOffset = region.iEndIndex;

                            string bannerText;
                            regions[0].GetBanner(out bannerText);
                            outline.BannerText = bannerText;
                            uint state;
                            regions[0].GetState(out state);
                            // True only when the state equals hrsExpanded exactly.
                            outline.IsExpanded = state == (uint)HIDDEN_REGION_STATE.hrsExpanded;
                            uint behavior;
                            regions[0].GetBehavior(out behavior);
                            outline.IsEditorControlled = behavior == (uint)HIDDEN_REGION_BEHAVIOR.hrbClientControlled;
                            // A second span array is zeroed and filled by GetSpan again, so the
                            // text read below uses the region's current extent.
                            TextSpan[] ts1 = new TextSpan[1];
                            ts1[0].iStartLine = 0;
                            ts1[0].iStartIndex = 0;
                            ts1[0].iEndLine = 0;
                            ts1[0].iEndIndex = 0;
                            regions[0].GetSpan(ts1);

                            string lineText;
                            // Reading starts at index 0 of the region's first line, so SpanText
                            // also includes any text before the region's start offset on that
                            // line.
                            textLines.GetLineText(ts1[0].iStartLine, 0, ts1[0].iEndLine, ts1[0].iEndIndex, out lineText);
                            outline.SpanText = lineText;

                            // The list is keyed by the one-based start line, and SortedList.Add
                            // throws on a duplicate key, so only the first region starting on a
                            // given line is kept.
                            if (!outlines.ContainsKey(outline.StartLine))
                                outlines.Add(outline.StartLine, outline);
                        }
                }
            }

            // Releases the enumerator's wrapper once every region has been read.
            Marshal.ReleaseComObject(textEnum);
            return outlines;
        }

	#endregion

    }

}
