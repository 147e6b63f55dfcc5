using System.Runtime.CompilerServices;

// The start and the tests read a cope comment block's lines (internal to CopeCommentBlock).
[assembly: InternalsVisibleTo("Start")]
[assembly: InternalsVisibleTo("Cam.Tests")]
