namespace OutlinesSupport
{
    /// <summary>
    /// Code outlines are couteted as vertical, non-scrolling areas within the code window(s), where sections of
    /// code can be collapsed or expanded at design-time and run-time.
    /// </summary>
    public class Outline
    {
        /// <summary>
        /// Default constructor.  Sets up a default object to work with.
        /// </summary>
        public Outline()
        {
        }

        /// <summary>
        /// Constructor. Sets up an object to work with.
        /// </summary>
        /// <param name="StartLine">The first line of a given text region.</param> 
        /// <param name="StartLineOffset">The character offset where the outline region begins.</param> 
        /// <param name="EndLine">The last line of a given text region.</param> 
        /// <param name="EndLineOffset">The character offset where the outline region ends.</param> 
        /// <param name="IsExpanded">State of the region when loaded.</param> 
        /// <param name="IsEditorControlled">If the region element can be controlled by the editor.</param> 
        /// <param name="SpanText">The text that is to be hidden when the element is collapsed.</param> 
        public Outline(int StartLine, int StartLineOffset, int EndLine, int EndLineOffset, bool IsExpanded, bool IsEditorControlled, string SpanText)
        {
            // Values are stored as given with no checks, so an end before the start, negative
            // offsets or a null SpanText are all accepted.
            _StartLine = StartLine;
            _StartLineOffset = StartLineOffset;
            _EndLine = EndLine;
            _EndLineOffset = EndLineOffset;
            _IsExpanded = IsExpanded;
            _IsEditorControlled = IsEditorControlled;
            // BannerText is not among the parameters, so an outline built here still has a null
            // banner.
            _SpanText = SpanText;
        }

        /// <value>The first line of a given text region.</value> 
        public int StartLine
        {
            get { return _StartLine; }
            // Changing one bound does not adjust the other, so callers must keep StartLine at or
            // before EndLine themselves.
            set { _StartLine = value; }
        }

        /// <value>The character offset within the first line where the outline region begins.</value> 
        public int StartLineOffset
        {
            get { return _StartLineOffset; }
            // Offsets are not checked against line length; a value past the end of its line is
            // kept as is.
            set { _StartLineOffset = value; }
        }

        /// <value>The last line of a given text region.</value> 
        public int EndLine
        {
            get { return _EndLine; }
            set { _EndLine = value; }
        }

        /// <value>The character offset within the last line where the outline region ends.</value> 
        public int EndLineOffset
        {
            get { return _EndLineOffset; }
            set { _EndLineOffset = value; }
        }

        /// <value>State of the region when loaded.</value> 
        public bool IsExpanded
        {
            get { return _IsExpanded; }
            // This flag is the only stored state; IsCollapsed is its negation, so setting this
            // also flips IsCollapsed.
            set { _IsExpanded = value; }
        }

        /// <value>If the region element can be controlled by the editor, or is it forced.</value> 
        public bool IsEditorControlled
        {
            get { return _IsEditorControlled; }
            set { _IsEditorControlled = value; }
        }

        /// <value>The text that is visible when the region element is collapsed.</value> 
        public string BannerText
        {
            // Nothing in this class assigns _BannerText, so it stays null until this setter is
            // called; the constructor leaves it unset.
            get { return _BannerText; }
            set { _BannerText = value; }
        }

        /// <value>the text that is to be hidden when the element is collapsed.</value> 
        public string SpanText
        {
            get { return _SpanText; }
            set { _SpanText = value; }
        }

        /// <value>The character length of the BannerText string.</value> 
        public int BannerTextLength
        {
            // Throws NullReferenceException while BannerText is null, which is always the case
            // until BannerText has been set.
            get { return _BannerText.Length; }
        }

        /// <value>The character length of the SpanText string.</value> 
        public int SpanTextLength
        {
            // Throws NullReferenceException when SpanText is null, for example after the default
            // constructor or when null was passed in.
            get { return _SpanText.Length; }
        }

        /// <value>Read the state of the region.</value> 
        public bool IsCollapsed
        {
            // Derived only from IsExpanded and never stored, so the two always agree; setting
            // IsExpanded is the only way to change it.
            get { return ! IsExpanded; }
        }

        #region private

        /// <summary>
        /// The first line of a given text region.
        /// </summary>
        private int _StartLine;

        /// <summary>
        /// The character offset where the outline region begins.
        /// </summary>
        private int _StartLineOffset;

        /// <summary>
        /// The last line of a given text region.
        /// </summary>
        private int _EndLine;

        /// <summary>
        /// The character offset where the outline region ends.
        /// </summary>
        private int _EndLineOffset;

        /// <summary>
        /// State of the region when loaded.
        /// </summary>
        private bool _IsExpanded;

        /// <summary>
        /// If the region element can be controlled by the editor.
        /// </summary>
        private bool _IsEditorControlled;

        /// <summary>
        /// SpanText that is hidden when the element is collapsed.
        /// </summary>
        private string _SpanText;

        /// <summary>
        /// BannerText when the element is collapsed, the text that is normally visible.
        /// </summary>
        private string _BannerText;

        #endregion private
    }
}
