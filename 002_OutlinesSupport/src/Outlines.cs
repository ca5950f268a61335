/*
 * Lists the collapsed outlining regions of an open Visual Studio document as Outline objects keyed
 * by their 1-based start line. GetOutlinedRegions stores the DTE2 it receives, and every service
 * lookup then goes through that object as a COM service provider. The running document table
 * yields the file's text buffer, the text manager yields the buffer's active view, the editor
 * adapters wrap it as a WPF view, and the outlining manager reports its collapsed regions. Any
 * service or view that cannot be found becomes null along this chain, and the result is then an
 * empty list.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Collections;
using System.Runtime.InteropServices;
using EnvDTE80;
using Microsoft.VisualStudio;
using Microsoft.VisualStudio.ComponentModelHost;
using Microsoft.VisualStudio.Editor;
using Microsoft.VisualStudio.TextManager.Interop;
using Microsoft.VisualStudio.OLE.Interop;
using Microsoft.VisualStudio.Shell;
using Microsoft.VisualStudio.Shell.Interop;
using Microsoft.VisualStudio.Text;
using Microsoft.VisualStudio.Text.Editor;
using Microsoft.VisualStudio.Text.Outlining;

namespace OutlinesSupport
{
    public class Outlines
    {
        /// <summary>
        /// Set only by GetOutlinedRegions; GetService casts it to the OLE service provider, so
        /// every private helper returns null until a call has stored it.
        /// </summary>
        private DTE2 dte;

        public Outlines()
        {

        }

        private IOutliningManagerService OutliningManagerService
        {
            get
            {
                return GetComponentModelService<IOutliningManagerService>();
            }
        }

        private IVsEditorAdaptersFactoryService VsEditorAdaptersFactoryService
        {
            get
            {
                return GetComponentModelService<IVsEditorAdaptersFactoryService>();
            }
        }

        /// <summary>
        /// Returns null instead of throwing when the component model is unavailable; the properties
        /// that use it query again on every access, nothing is cached.
        /// </summary>
        private InterfaceType GetComponentModelService<InterfaceType>() 
            where InterfaceType : class
        {
            if (ComponentModel == null)
                return null;

            return 
                (InterfaceType) ComponentModel.GetService<InterfaceType>();
        }

        private IComponentModel ComponentModel
        {
            get
            {
                return 
                    (IComponentModel) GetService<IComponentModel, 
                        SComponentModel>();
            }
        }


        /// <summary>
        /// Queries by the GUID of the ServiceType marker type and asks for IUnknown, then casts the
        /// wrapped object with as. The result is null if dte is not a service provider, the query
        /// fails, or the object lacks InterfaceType.
        /// </summary>
        private InterfaceType GetService<InterfaceType, ServiceType>() 
            where InterfaceType : class
        {
            InterfaceType service = null;
            Microsoft.VisualStudio.OLE.Interop.IServiceProvider serviceProvider =
                dte as Microsoft.VisualStudio.OLE.Interop.IServiceProvider;
            if (serviceProvider != null)
            {
                Guid guidService = typeof(ServiceType).GUID;
                Guid guidInterface = VSConstants.IID_IUnknown;
                IntPtr ptrService = System.IntPtr.Zero;
                if (ErrorHandler.Succeeded(
                    serviceProvider.QueryService(ref guidService,
                    ref guidInterface, out ptrService)))
                {
                    try
                    {
                        service = Marshal.GetObjectForIUnknown(ptrService) as InterfaceType;
                    }
                    finally
                    {
                        // Drops the reference QueryService placed on the raw pointer; the managed
                        // wrapper from GetObjectForIUnknown keeps its own reference, so the object
                        // stays alive.
                        Marshal.Release(ptrService);
                    }
                }
            }

            return service;
        }

        private IVsRunningDocumentTable RunningDocumentTable
        {
            get
            {
                return GetService<IVsRunningDocumentTable,
                        SVsRunningDocumentTable>();
            }
        }

        /// <summary>
        /// RDT_NoLock finds the document without locking it, so no matching unlock is needed; a
        /// file that is not open in the running document table gives null.
        /// </summary>
        private IVsTextBuffer GetTextBuffer(string filePath)
        {
            IVsTextBuffer textBuffer = null;
            if (RunningDocumentTable == null)
                return null;

            IVsHierarchy hierarchy;
            UInt32 itemId;
            IntPtr docDataPointer;
            UInt32 docCookie;
            if (ErrorHandler.Succeeded(
                RunningDocumentTable.FindAndLockDocument(
                    (UInt32)_VSRDTFLAGS.RDT_NoLock, filePath,
                    out hierarchy, out itemId, out docDataPointer,
                    out docCookie)))
            {
                try
                {
                    textBuffer =
                        Marshal.GetObjectForIUnknown(docDataPointer) as IVsTextBuffer;
                }
                finally
                {
                    // Balances the reference on the returned document data pointer once the
                    // managed wrapper exists.
                    Marshal.Release(docDataPointer);
                }
            }

            return textBuffer;
        }

        private IVsTextManager TextManager
        {
            get
            {
                return GetService<IVsTextManager, SVsTextManager>();
            }
        }

        /// <summary>
        /// Passing 0 to GetActiveView does not require the view to have focus; the native view is
        /// then converted to the WPF view the outlining service works with.
        /// </summary>
        private ITextView GetTextView(string filePath)
        {
            IVsTextBuffer textBuffer = GetTextBuffer(filePath);

            if (textBuffer == null)
                return null;

            if (TextManager == null)
                return null;

            IVsTextView textView;
            if (ErrorHandler.Succeeded(
                TextManager.GetActiveView(0,
                    textBuffer, out textView)))
            {
                if (textView != null)
                {
                    if (VsEditorAdaptersFactoryService != null)
                    {
                        return VsEditorAdaptersFactoryService.GetWpfTextView(textView);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// The span covers the whole current snapshot, from 0 to its length, so collapsed regions
        /// anywhere in the document are requested.
        /// </summary>
        private IEnumerable<ICollapsed> GetCollapsedRegions(string filePath)
        {
            ITextView textView = GetTextView(filePath);
            if (textView != null)
            {
                if (OutliningManagerService != null)
                {
                    IOutliningManager outliningManager = OutliningManagerService.GetOutliningManager(textView);

                    if (outliningManager != null)
                    {
                        ITextSnapshot current = textView.TextBuffer.CurrentSnapshot;
                        SnapshotSpan span = new SnapshotSpan(current, 0, current.Length);

                        return outliningManager.GetCollapsedRegions(span);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Only collapsed regions are reported, which is why every Outline gets IsExpanded false;
        /// with no view or no regions the list comes back empty.
        /// </summary>
        public virtual SortedList GetOutlinedRegions(string Filename, DTE2 dte)
        {
            SortedList SL = new SortedList();
            this.dte = dte;
            Outline OL;
            ITextView textView = GetTextView(Filename);
            if (textView != null)
            {
                ITextBuffer buffer = textView.TextBuffer;
                ITextSnapshot snapshot = buffer.CurrentSnapshot;
                IEnumerable<ICollapsed> enumerableCollection = GetCollapsedRegions(Filename);
                if (enumerableCollection == null)
                    return SL;
                foreach (ICollapsed collapsed in enumerableCollection)
                {
                    ITrackingSpan extentSpan = collapsed.Extent;
                    // need to get the actual SnapshotSpan first
                    SnapshotSpan realSpan = extentSpan.GetSpan(snapshot);

                    // Offsets are columns within the line, for example a region starting at
                    // absolute position 130 on line index 4, which starts at 120, gives
                    // startLineNum 4 and offset 10.
                    SnapshotPoint spanStart = realSpan.Start;
                    int absStartPosition = spanStart.Position;
                    ITextSnapshotLine startLine = snapshot.GetLineFromPosition(absStartPosition);
                    int startLineNum = startLine.LineNumber;
                    int startLineOffset = absStartPosition - (int) startLine.Start;

                    // The end point is exclusive, so the end offset is the column just past the
                    // region's last character.
                    SnapshotPoint spanEnd = realSpan.End;
                    int absEndPosition = spanEnd.Position;
                    ITextSnapshotLine endLine = snapshot.GetLineFromPosition(absEndPosition);
                    int endLineNum = endLine.LineNumber;
                    int endLineOffset = absEndPosition - (int) endLine.Start;

                    OL = new Outline();
                    // Snapshot line numbers are zero-based; adding 1 yields the line numbers shown
                    // in the editor, so line index 4 becomes 5.
                    OL.StartLine = startLineNum + 1;
                    OL.EndLine = endLineNum + 1;
                    OL.StartLineOffset = startLineOffset;
                    OL.EndLineOffset = endLineOffset;
                    // Both collapsed forms are objects, and ToString turns them into the banner
                    // and hint strings.
                    OL.BannerText = collapsed.CollapsedForm.ToString();
                    OL.SpanText = collapsed.CollapsedHintForm.ToString();
                    OL.IsExpanded = false;

                    // SortedList.Add throws on a duplicate key, so only the first collapsed region
                    // starting on a given line is kept.
                    if (!SL.ContainsKey(OL.StartLine))
                        SL.Add(OL.StartLine, OL);
                }
            }

            return SL;
        }
    }
}
