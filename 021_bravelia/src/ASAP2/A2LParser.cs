/*
 * Reads an ASAP2 description from a file or stream one character at a time. It splits the text
 * into tokens, skipping block and line comments and keeping quoted strings, and builds a node tree
 * from /begin ... /end pairs. Tokens after a node's keyword collect in one shared list; when that
 * node's /end arrives, the node parses its slice, and named nodes of listed kinds are stored in
 * per-kind dictionaries. An /include splices the named file's text into the read buffer ahead of
 * the unread rest. After a successful pass, parse hands the dictionaries to the project, runs the
 * nodes' post-passes in a fixed order and then a consistency check. Every diagnostic goes through
 * onParserMessage, which counts warnings and errors; Dispose deletes temporary files.
 */
using bravelia.ASAP2.CCP;
using bravelia.ASAP2.Formulas;
using bravelia.ASAP2.Properties;
using bravelia.ASAP2.XCP;
using bravelia.Helpers;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace bravelia.ASAP2
{
	/// <summary>
	/// One instance serves one parse: the dictionaries, MaxBegin and the message counters are
	/// filled while parsing, and nothing in this class resets them.
	/// </summary>
	public sealed class A2LParser : IDisposable
	{
		/// <summary>
		/// Starts at 65536 characters. read_phys_file_max_tokens replaces it by reference with the
		/// merged buffer's length, so later reader.Read calls fill the whole enlarged buffer.
		/// </summary>
		private int BufferSize;
		private A2LPROJECT m_Project;
		/// <summary>
		/// Filled by storeNodeToDictionary as each node's /end is processed. The comparer chosen in
		/// the constructor decides whether names that differ only in case collide.
		/// </summary>
		private readonly IDictionary<string, A2LMEASUREMENT> MeasurementDict;
		/// <summary>
		/// Holds both AXIS_PTS and CHARACTERISTIC nodes under their common record-layout base type,
		/// so both kinds share one namespace.
		/// </summary>
		private readonly IDictionary<string, A2LRECORD_LAYOUT_REF> ChararacteristicsDict;
		private readonly IDictionary<string, A2LREFBASE> FunctionDict;
		private readonly IDictionary<string, A2LREFBASE> GroupDict;
		private readonly IDictionary<string, A2LCOMPU_METHOD> CompuMethodDict;
		private readonly IDictionary<string, A2LRECORD_LAYOUT> RecordLayoutDict;
		private readonly IDictionary<string, A2LCOMPU_TAB> CompuTabDict;
		private readonly IDictionary<string, A2LCOMPU_VTAB> CompuVTabDict;
		private readonly IDictionary<string, A2LUNIT> UnitDict;
		private readonly IDictionary<string, A2LVIRTUAL> VirtualDict;
		private readonly IDictionary<string, A2LBLOB> BlobDict;
		private readonly IDictionary<string, A2LTYPEDEF> TypeDefDict;
		private readonly IDictionary<string, A2LINSTANCE> InstanceDict;
		private readonly IDictionary<string, A2LTRANSFORMER> TransformerDict;
		private readonly IDictionary<string, A2LCOMPU_VTAB_RANGE> CompuVTabRangeDict;
		/// <summary>
		/// Not filled here; onParsingCompleted only hands it to the project.
		/// </summary>
		private readonly A2LFormulaDict FormulaDict;
		/// <summary>
		/// Counts every /begin seen and is never decremented; it is only reported in the completion
		/// message.
		/// </summary>
		private int MaxBegin;
		/// <summary>
		/// -1 means no ASAP2_VERSION has been read yet. parse_internal uses this to decide that the
		/// next token is the major number rather than the minor.
		/// </summary>
		private int m_MajorVersion;
		private int m_MinorVersion;
		public event EventHandler<A2LParserProgressEventArgs> ProgressChanged;
		public event EventHandler<ParserEventArgs> ParserMessage;

		static A2LParser()
		{
			// If the version is null, the ?. operators pass nulls to string.Format, which renders
			// them as empty, giving "..".
			var asap2PrsVer = Extensions.AppVersion;
			Version = string.Format("{0}.{1}.{2}", asap2PrsVer?.Major, asap2PrsVer?.Minor, asap2PrsVer?.Build);
		}

		public A2LParser()
		{
			BufferSize = 65536;
			FormulaDict = new A2LFormulaDict();
			m_MajorVersion = -1;
			m_MinorVersion = -1;
			IncludedFiles = new List<string>();
			// Strict parsing makes every name lookup case-sensitive. Otherwise names differing
			// only in case count as duplicates.
			StringComparer comparer = Settings.Default.StrictParsing ? StringComparer.Ordinal : StringComparer.OrdinalIgnoreCase;
			MeasurementDict = new Dictionary<string, A2LMEASUREMENT>(comparer);
			ChararacteristicsDict = new Dictionary<string, A2LRECORD_LAYOUT_REF>(comparer);
			FunctionDict = new SortedDictionary<string, A2LREFBASE>(comparer);
			GroupDict = new SortedDictionary<string, A2LREFBASE>(comparer);
			CompuMethodDict = new SortedDictionary<string, A2LCOMPU_METHOD>(comparer);
			RecordLayoutDict = new SortedDictionary<string, A2LRECORD_LAYOUT>(comparer);
			CompuTabDict = new SortedDictionary<string, A2LCOMPU_TAB>(comparer);
			CompuVTabDict = new SortedDictionary<string, A2LCOMPU_VTAB>(comparer);
			UnitDict = new SortedDictionary<string, A2LUNIT>(comparer);
			VirtualDict = new SortedDictionary<string, A2LVIRTUAL>(comparer);
			BlobDict = new SortedDictionary<string, A2LBLOB>(comparer);
			TypeDefDict = new SortedDictionary<string, A2LTYPEDEF>(comparer);
			InstanceDict = new SortedDictionary<string, A2LINSTANCE>(comparer);
			TransformerDict = new SortedDictionary<string, A2LTRANSFORMER>(comparer);
			CompuVTabRangeDict = new SortedDictionary<string, A2LCOMPU_VTAB_RANGE>(comparer);
		}

		public string TmpFileName { get; private set; }
		internal string AdditionalTmpFileName { get; set; }
		public List<string> IncludedFiles { get; private set; }
		public static string Version { get; private set; }
		public string FileName { get; private set; }
		public A2LPROJECT Project { get => m_Project; set => m_Project = value; }
		public int CountErrors { get; private set; }
		public int CountWarnings { get; private set; }
		public int MajorVersion => m_MajorVersion;
		public int MinorVersion => m_MinorVersion;

		/// <summary>
		/// FileName is set before parsing because read_phys_file_max_tokens resolves relative
		/// include paths against this file's directory.
		/// </summary>
		public bool parse(string filename, bool deleteEmptyNodes = false, Encoding encoding = null, bool createTempFile = false)
		{
			using (var fs = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read, 1048576, FileOptions.SequentialScan))
			{
				FileName = filename;
				return parse(fs, deleteEmptyNodes, encoding, createTempFile);
			}
		}

		public bool parse(Stream stream, bool deleteEmptyNodes = false, Encoding encoding = null, bool createTempFile = false)
		{
			int startTime = Environment.TickCount;
			// A null encoding falls back to Encoding.Default. The StreamReader may still switch
			// encoding if it detects a byte order mark.
			int lines = parse_internal(stream, deleteEmptyNodes, encoding ?? Encoding.Default, createTempFile);
			bool result = onParsingCompleted(lines, (uint)(Environment.TickCount - startTime));
			// The post-passes run only when onParsingCompleted accepted the result, because they
			// rely on m_Project and the dictionaries it has just received.
			if (result)
			{
				// The nodes that complete themselves once the whole file is read.
				List<A2LNODE> nodes = m_Project.getNodeList<A2LNODE>(true);
				foreach (IAsap2StdEnd module in m_Project.getNodeList<A2LMODULE>())
					module.AddStdObligatoryObjects(this);
				// Order matters: standard objects are added first, then internal references, then
				// cross references, then callbacks. The project's finish hook runs after all of
				// them.
				foreach (IA2LDependent node in nodes.OfType<IA2LDependent>())
					node.buildInternalReferences(this);
				foreach (IA2LObject node in nodes.OfType<IA2LObject>())
					node.BuildCrossReferences(this);
				foreach (IParserCallback node in nodes.OfType<IParserCallback>())
					node.execute(this);
				((IA2LParserFinished)m_Project).onParsingFinished(this);
				onParserMessage(new ParserEventArgs(m_Project, MessageType.Information, string.Format(Resources.strStartCheckingLinks)));
				// Runs last, so resolved references such as RefCompuMethod and RefRecordLayout are
				// already set when they are checked.
				check_consistency();
			}
			return result;
		}

		/// <summary>
		/// Returns the number of line breaks read, or 0 when comments or /begin-/end pairs are
		/// unbalanced or a nested comment is met under strict parsing. The caller treats 0 as
		/// failure.
		/// </summary>
		private int parse_internal(Stream stream, bool deleteEmptyNodes, Encoding encoding, bool createTempFile)
		{
			// Incremented per /begin and decremented per /end; any value other than zero at the
			// end means the nesting is unbalanced.
			int processedNodeCount = 0;
			int commentNestCount = 0;
			int currentLine = 0;
			var nodeStack = new Stack<NodeInfo>();
			// Names the node that currently receives tokens. m_EmptyInfo has a null Node and
			// stands for top level.
			var curInfo = NodeInfo.m_EmptyInfo;

			// One list shared by all open nodes. Each NodeInfo records the list's length at its
			// start. At /end, the node parses the tokens from that index onward, and those tokens
			// are removed, so the parent's later tokens append after its own earlier ones.
			var tokenList = new List<string>();
			var sbToken = new StringBuilder();
			// Collects the current physical line for the optional temp-file copy.
			var sbLine = new StringBuilder();
			bool beginflag = false;
			bool nodeDeleted = false;
			// True while tokens belong to the open node. /end clears it, so the next token is read
			// as the keyword that follows /end.
			bool readRest = false;
			bool stringClosed = false;
			bool isInclude = false;
			bool asap2VersionFlag = false;
			bool deleteParsingFaultyNode = false;
			// Depth of open IF_DATA nodes, passed to A2LNODE.create so that nodes created inside
			// an IF_DATA know it.
			int ifDataCount = 0;
			int lineBegin = 0;  // store line number of a /begin for error msg
			int i = 0, charCount = 0, actual_read = 0, read = 0;
			// Maps each comment nesting depth to the line where that depth was first opened, for
			// the unbalanced-comment message.
			var commentLineDict = new Dictionary<int, int>();
			char cur = '\0';
			char pre;
			var state = TokenState.None;

			char[] buffer = new char[BufferSize];

			StreamWriter sw = null;
			if (createTempFile)
			{
				// The copy uses the same encoding. Its path is kept in TmpFileName so Dispose can
				// delete it.
				string tmpPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
				FileStream fs = new FileStream(tmpPath, FileMode.Create, FileAccess.Write, FileShare.None, 1048576);
				TmpFileName = tmpPath;
				sw = new StreamWriter(fs, encoding);
			}

			try
			{
				var reader = new StreamReader(stream, encoding, true);
				// Stream length is the progress total, so the stream must report Length.
				actual_read = (int)reader.BaseStream.Length;
				// Starts with i == read == 0, so the first pass fills the buffer. Whenever i
				// reaches read the buffer is refilled, and a read of 0 ends the loop.
				while (i <= read)
				{
					if (i == read)
					{
						read = reader.Read(buffer, 0, BufferSize);
						if (read == 0)
							break;
						else
							i = 0;// start reading at buffer begin
					}

					pre = cur;
					cur = buffer[i++];
					++charCount;

					if ((charCount % 1048576) == 0) // update progress every 1M chars
						onProgressChanged(new A2LParserProgressEventArgs(charCount, actual_read));

					// For an unsupported node, every raw character after its name goes into
					// Comment, so setContent later gets the text as written.
					if (curInfo.Node is A2LUNSUPPORTEDNODE && readRest)
						curInfo.AppendToComment(cur);

					// Between /include and its file name, characters are neither copied to the
					// temp file nor counted as lines.
					if (!isInclude)
					{
						// && binds tighter than ||, so CR always counts and LF counts only when
						// not after CR. A CR LF pair counts once, and its LF lands at the start of
						// the next sbLine.
						if (cur == '\r' || cur == '\n' && pre != '\r')
						{
							++currentLine;
							// write line
							if (sbLine.Length == 0)
							{
								if (sw != null)
									sw.WriteLine();
							}
							else
							{
								// Drops the LF left over from a CR LF pair before writing the
								// line.
								int index = sbLine[0] == '\n' ? 1 : 0;
								if (sw != null)
									sw.WriteLine(sbLine.ToString(index, sbLine.Length - index));
							}
							sbLine.Clear();

							if (state == TokenState.LineComment) // line comment ends with the line break
								state = TokenState.None;
						}
						else
							sbLine.Append(cur);
					}

					// Skips every character of a line comment; only the line-break handling above
					// runs for them.
					if (state == TokenState.LineComment)
						continue;

					// A closing quote was just seen. If another quote follows, the pair stands for
					// one quote and the string goes on: "a""b" becomes the token a"b. Any other
					// character ends the string and is not processed further.
					if (state == TokenState.StringEnd)
					{
						if (cur == '"') // doubled terminator inside a string
						{
							state = TokenState.InString;
							sbToken.Append(cur);
							continue;
						}
						else
							state = TokenState.None;
					}
					else
					{
						bool append = true;
						switch (cur)
						{
							case '*':
								if (pre == '/' && state != TokenState.InString)
								{
									commentNestCount = (deleteParsingFaultyNode ? 1 : commentNestCount + 1);
									// The '/' was already appended as a token character when it
									// arrived, so it is removed here.
									if (sbToken.Length > 0)
										sbToken.Remove(sbToken.Length - 1, 1); // remove /
									if (state == TokenState.Comment && !deleteParsingFaultyNode)
									{
										if (Settings.Default.StrictParsing)
										{
											onParserMessage(new ParserEventArgs(m_Project, MessageType.Error, string.Format(Resources.strNestedCommentNotAllowed, currentLine + 1)));
											return 0;
										}
										if (!commentLineDict.ContainsKey(commentNestCount))
											commentLineDict[commentNestCount] = currentLine + 1;
									}
									state = TokenState.Comment;
									append = false;
								}
								break;
							case '/':
								if (state != TokenState.InString) // not in C-String
								{
									if (pre == '*')
									{
										--commentNestCount;
										if (commentNestCount <= 0)
										{
											state = TokenState.None;
											append = false;
										}
									}
									else if (pre == '/' && state != TokenState.Comment)
									{
										// Clears the partial token that holds the first '/'.
										state = TokenState.LineComment;
										sbToken.Clear(); // rest of the line is comment, so no token yet
										continue;
									}
								}
								break;

							case '\\':
								if (state == TokenState.InString && pre == '\\')
								{
									// In a string, \\ keeps only the first backslash. Clearing cur
									// makes pre '\0' for the next character, so a following quote
									// is not treated as escaped.
									cur = '\0'; // an escaped backslash must not escape the next char
									continue;
								}
								break;

							case '"':
								if (state == TokenState.Comment)
									continue; // terminator in comment is none
								// \" keeps the quote and drops the backslash already in the token.
								// append stays true, so the quote is appended.
								if (pre == '\\')
								{
									if (sbToken.Length > 0)
										sbToken.Remove(sbToken.Length - 1, 1);
								}
								else if (state == TokenState.InString)
								{
									state = TokenState.StringEnd;
									stringClosed = true; // accept empty strings as tokens
									continue;
								}
								else
								{
									// An opening quote starts a string; the quote itself is not
									// part of the token.
									state = TokenState.InString;
									append = false;
								}
								break;

							case '\t':
							case '\n':
							case '\r':
							case ' ':
								if (state == TokenState.Token) // token ends with whitespace
									state = TokenState.None;
								// Whitespace ends a bare token but is kept inside a string.
								if (state != TokenState.InString)
									append = false;
								break;
						}
						if (append)
						{
							// The first character that is not whitespace, outside strings and
							// comments, starts a bare token. In Comment state nothing is appended.
							if (state == TokenState.None) // examine token type
								state = TokenState.Token;
							if (state == TokenState.InString || state == TokenState.Token)
								sbToken.Append(cur);
						}
					}

					// new token?
					if (state == TokenState.None && (sbToken.Length != 0 || stringClosed))
					{
						stringClosed = false;
						string sToken = sbToken.ToString();
						// Only at top level is ASAP2_VERSION recognised. The next two tokens are
						// taken as major and minor: "ASAP2_VERSION 1 71" yields 1 and 71. A
						// non-numeric token gives 0 but still moves on.
						if (nodeStack.Count == 0 && sToken == "ASAP2_VERSION")
							asap2VersionFlag = true;
						else if (asap2VersionFlag && m_MajorVersion == -1)
							int.TryParse(sToken, out m_MajorVersion);
						else if (asap2VersionFlag)
						{
							int.TryParse(sToken, out m_MinorVersion);
							asap2VersionFlag = false;
						}
						else if (sToken == "/include")
						{
							// Clears /include from the written line; with isInclude set, the file
							// name after it is not written either.
							sbLine.Clear(); // remove /include from the written line
							isInclude = true;
						}
						else if (sToken == "/begin")  // add each node to list
						{
							// The token after /begin is the node keyword. lineBegin keeps the line
							// number for the node being created.
							MaxBegin++;
							processedNodeCount++;
							beginflag = true;

							lineBegin = currentLine;
						}
						else if (sToken == "/end")  // pop nodes from list and link
						{
							processedNodeCount--;
							// Stops raw-text collection, so characters up to the keyword after
							// /end are not added to any node.
							readRest = false;

							NodeInfo node_info;
							if (nodeStack.Count > 0)
								node_info = nodeStack.Pop();
							else
								node_info = NodeInfo.m_EmptyInfo;
							curInfo = node_info;

							if (curInfo.Node != null)
							{
								curInfo.Node.EndLine = currentLine;
								if (curInfo.Node.Type == A2LType.IF_DATA)
									ifDataCount--;
								if (curInfo.Comment != null && curInfo.Comment.Length > 0)
								{
									// Comment ends with "/end" plus the whitespace that ended that
									// token, so 5 characters are cut and trailing whitespace is
									// trimmed. For example, "0x10\n  /end " becomes "0x10".
									curInfo.Comment.Length -= ("/end".Length + 1);
									int len = curInfo.Comment.Length - 1;
									for (; len > 0 && char.IsWhiteSpace(curInfo.Comment[len]); --len) ;// remove whitespace
									curInfo.Comment.Length = len + 1;

									((A2LUNSUPPORTEDNODE)curInfo.Node).setContent(this, ref tokenList, curInfo.LineIndex, curInfo.Comment);
									curInfo.Comment = null;
								}

								// If parseInternal throws, result stays true. The error is
								// reported and the node is kept even when deleteEmptyNodes is set.
								bool result = true;
								try
								{
									result = curInfo.Node.parseInternal(this, ref tokenList, curInfo.LineIndex);
								}
								catch (FormatException e)
								{
									onParserMessage(new ParserEventArgs(curInfo.Node, MessageType.Error, string.Format(Resources.strValueFormatError, e.Message)));
								}
								catch (ArgumentException e)
								{
									onParserMessage(new ParserEventArgs(curInfo.Node, MessageType.Error, string.Format(Resources.strValueFormatError, e.Message)));
								}
								catch (OverflowException e)
								{
									onParserMessage(new ParserEventArgs(curInfo.Node, MessageType.Error, string.Format(Resources.strValueOverflowError, e.Message)));
								}
								catch (Exception e)
								{
									onParserMessage(new ParserEventArgs(curInfo.Node, MessageType.Error, string.Format(Resources.strValueUnkownError, e.Message)));
								}
								// Drops this node's tokens, so the list again holds only the
								// enclosing nodes' tokens.
								tokenList.RemoveRange(curInfo.LineIndex, tokenList.Count - curInfo.LineIndex);
								// With deleteEmptyNodes, a childless node whose parse returned
								// false is removed. Otherwise a node whose name is already stored
								// is removed. nodeDeleted suppresses the keyword check on the next
								// token.
								if (deleteEmptyNodes && !result
									&& (curInfo.Node.Childs == null || curInfo.Node.Childs.Count == 0) && curInfo.Node.Parent != null)
								{
									curInfo.Node.Parent.Childs.Remove(curInfo.Node);
									nodeDeleted = true;
								}
								else if (!storeNodeToDictionary(curInfo.Node) && curInfo.Node.Parent != null)
								{
									curInfo.Node.Parent.Childs.Remove(curInfo.Node);
									nodeDeleted = true;
								}
								// Comment state is reset after each completed node.
								deleteParsingFaultyNode = false;
								commentNestCount = 0;
							}
						}
						else if (isInclude)
						{
							isInclude = false;
							// Adds the included file's length to the progress total. The token
							// after the include is read from the merged buffer that the call
							// returns through i, read, BufferSize and buffer.
							actual_read += read_phys_file_max_tokens(sToken, encoding, curInfo.Node, ref i, ref read, ref BufferSize, ref buffer);
						}
						else if (beginflag)  // add first token (name) to a2l_node and create a new one
						{
							// readRest is set here, so the tokens that follow go to the new node.
							readRest = true;
							beginflag = false;

							// Cuts the parent's raw text at its first '/', removing the /begin
							// that opened this child. Without this, the parent's content would
							// contain the child's opening.
							if (curInfo.Node != null && curInfo.Comment != null && curInfo.Comment.Length > 0)
							{
								int index = curInfo.Comment.ToString().IndexOf('/');
								if (index >= 0)
									curInfo.Comment.Length = index;
							}

							var node = A2LNODE.create(this, curInfo.Node, sToken, lineBegin, ifDataCount > 0);
							// The new node's tokens start at the current end of the shared list.
							curInfo = new NodeInfo(node, tokenList.Count);
							// The first PROJECT node becomes the project; later ones do not
							// replace it.
							if (m_Project == null && A2LType.PROJECT == node.Type)
								m_Project = node as A2LPROJECT;
							deleteParsingFaultyNode = !(node is A2LIF_DATA) && node is A2LUNSUPPORTEDNODE;
							nodeStack.Push(curInfo); // parent node
						}
						else if (readRest)  // add rest of tokens to list
						{
							tokenList.Add(sToken);
							// An IF_DATA node takes its first token as its name, and only then is
							// the IF_DATA depth raised.
							if (curInfo.Node != null && curInfo.Node.Type == A2LType.IF_DATA && curInfo.Node.Name == null)
							{
								curInfo.Node.Name = sToken;
								ifDataCount++;
							}
						}
						else  // node name following /end
						{
							// This token is the keyword after /end. It is compared with the closed
							// node's type, except for CONFIG, and then the parent resumes
							// receiving tokens.
							readRest = true;
							if (!nodeDeleted && curInfo.Node != null)
							{
								string type = curInfo.Node.Type.ToString();
								if (curInfo.Node.Type != A2LType.CONFIG && type != sToken)
								{
									onParserMessage(new ParserEventArgs(curInfo.Node, MessageType.Warning, string.Format(Resources.strNodeNameNotConform, currentLine, type, sToken)));
								}
							}
							nodeDeleted = false;
							curInfo = (nodeStack.Count > 0) ? nodeStack.Peek() : NodeInfo.m_EmptyInfo;
						}
						sbToken.Clear();
					}
				}
				// The last line has no line break after it, so it is written without one.
				if (sbLine.Length > 0)
				{
					int index = sbLine[0] == '\n' ? 1 : 0;
					string last = sbLine.ToString(index, sbLine.Length - index);
					if (last.Length > 0)
					{
						if (sw != null)
							sw.Write(last);
					}
				}
			}
			finally
			{
				// The temp file is closed even on the early return for nested comments or on an
				// exception.
				if (sw != null)
					sw.Dispose();
			}

			if (commentNestCount > 0)
			{
				var sb = new StringBuilder();
				// Lists the line where each still-open nesting depth was first opened.
				foreach (int line in commentLineDict.Values)
				{
					sb.AppendLine(line.ToString());
				}
				onParserMessage(new ParserEventArgs(m_Project, MessageType.Error, string.Format(Resources.strCommentNotBalanced, sb)));
			}
			else if (processedNodeCount != 0)
			{
				onParserMessage(new ParserEventArgs(m_Project, MessageType.Error, string.Format(Resources.strNodeNotBalanced)));
			}
			onProgressChanged(new A2LParserProgressEventArgs(actual_read, actual_read));

			// Either imbalance returns 0, which onParsingCompleted reports as not a valid file.
			if (commentNestCount > 0 || processedNodeCount != 0)
				return 0;

			return currentLine;
		}

		/// <summary>
		/// Resolves a relative path by switching the process-wide current directory to the main
		/// file's directory and restoring it afterwards. The new buffer is the included text, one
		/// '\n', then the unread rest of the old buffer. For example, read 65536 and i 1000 leave
		/// 64536 characters; with a 500-character include, the size is 65037. Returns the included
		/// file's byte length, or 0 after reporting a failure.
		/// </summary>
		private int read_phys_file_max_tokens(string file_name, Encoding encoding, A2LNODE node, ref int i, ref int read, ref int bufferSize, ref char[] buffer)
		{
			string orgCurrDir = Environment.CurrentDirectory;
			try
			{
				if (!Path.IsPathRooted(file_name))
				{
					Environment.CurrentDirectory = Path.GetDirectoryName(FileName);
				}
				using (var reader = new StreamReader(file_name, encoding, true, BufferSize))
				{
					string buffer_new = reader.ReadToEnd();
					int rest = read - i;

					bufferSize = rest + buffer_new.Length + 1;
					var buffer_merge = new char[bufferSize];
					buffer_new.CopyTo(0, buffer_merge, 0, buffer_new.Length);
					// The '\n' keeps the included text's last token from merging with the next
					// token of the including file; it is also counted as a line break.
					buffer_merge[buffer_new.Length] = '\n';
					Array.Copy(buffer, i, buffer_merge, buffer_new.Length + 1, rest);
					buffer = buffer_merge; i = 0; read = buffer_merge.Length;
					IncludedFiles.Add(((FileStream)reader.BaseStream).Name);
					onParserMessage(new ParserEventArgs(node, MessageType.Information, string.Format(Resources.strRefIncludedFileMsg, Path.GetFileName(file_name))));
					return (int)reader.BaseStream.Length;
				}
			}
			catch (Exception e)
			{
				onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strRefFailedToIncludedMsg, Path.GetFileName(file_name), e.Message)));
				return 0;
			}
			finally
			{
				Environment.CurrentDirectory = orgCurrDir;
			}
		}

		private void check_consistency()
		{
			// Walks every child node. It resets modification flags and checks per-type rules,
			// reporting problems as messages instead of failing. Only ArgumentNullException is
			// caught per node.
			TimeSpan startTime = TimeBase.Elapsed;
			int count = 0;

			((IHaveModifications)m_Project)?.ResetModificationFlag(this);
			foreach (A2LNODE node in m_Project.enumChildNodes<A2LNODE>())
			{
				try
				{
					count++;
					(node as IHaveModifications)?.ResetModificationFlag(this);
					{
						// The name and conversion checks apply to any node of those kinds. In the
						// else-if chain below, at most one further branch applies.
						if (node is A2LNAMEDNODE)
						{
							if (!string.IsNullOrEmpty(node.Name) && !isValidIdentifier(node.Name))
								onParserMessage(new ParserEventArgs(node, MessageType.Warning, string.Format(Resources.strInvalidIdentifier, node.Name)));
							// A name for which getFunction returns a non-empty result is reported
							// as reserved.
							if (!string.IsNullOrEmpty(bravelia.ASAP2.Helpers.CToCSharpMath.getFunction(node.Name)))
								onParserMessage(new ParserEventArgs(node, MessageType.Warning, string.Format(Resources.strIdentIsReserved, node.Name)));
						}

						if (node is A2LCONVERSION_REF cr)
						{
							// The reference equals the shared error placeholder, which is reported
							// as a missing conversion method.
							if (cr.RefCompuMethod == A2LCOMPU_METHOD.mErrorCompuMethod)
								onParserMessage(new ParserEventArgs(cr, MessageType.Error, string.Format(Resources.strMissingCompuMethod, cr.Conversion)));
							if (!string.IsNullOrEmpty(cr.Format))
							{
								Match m = A2LCOMPU_METHOD.FormatMatcher.Match(cr.Format);
								if (!m.Success || m.Value.Length != cr.Format.Length) // case "%4.2fNoKenn" or "% 3.1"
								{
									onParserMessage(new ParserEventArgs(cr, MessageType.Warning, string.Format(Resources.strInvalidFormatStr, cr.Format)));
								}
							}
						}

						if (node is A2LMOD_PAR mod_par)
						{
							foreach (string constName in mod_par.SystemConstants.Keys)
							{
								if (!string.IsNullOrEmpty(bravelia.ASAP2.Helpers.CToCSharpMath.getFunction(constName)))
									onParserMessage(new ParserEventArgs(node, MessageType.Warning, string.Format(Resources.strConstNameIsReserved, constName)));
							}
						}
						else if (node is A2LAXIS_DESCR ad)
						{
							if (ad.RefCompuMethod == A2LCOMPU_METHOD.mErrorCompuMethod)
								onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strMissingCompuMethod, ad.Conversion)));
							// NO_INPUT_QUANTITY stands for no input and needs no matching
							// measurement.
							if (!string.IsNullOrEmpty(ad.InputQuantity) && ad.InputQuantity != "NO_INPUT_QUANTITY" && ad.RefMeasurement == null)
								onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strMissingInputQuantity, ad.InputQuantity)));
							// COM_AXIS and RES_AXIS need a resolved axis-points reference, and
							// CURVE_AXIS needs a resolved curve-axis reference; other axis types
							// are not checked here.
							switch (ad.AxisType)
							{
								case AXIS_TYPE.COM_AXIS:
								case AXIS_TYPE.RES_AXIS:
									if (ad.RefAxisPtsRef == null)
										onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strMissingAxisPtsRef, ad.AxisPtsRef)));
									break;
								case AXIS_TYPE.CURVE_AXIS:
									if (ad.RefCurveAxisRef == null)
										onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strMissingCurveAxisRef, ad.CurveAxisRef)));
									break;
							}
						}
						else if (node is A2LAXIS_PTS ap)
						{
							if (!string.IsNullOrEmpty(ap.InputQuantity) && ap.InputQuantity != "NO_INPUT_QUANTITY" && ap.RefMeasurement == null)
								onParserMessage(new ParserEventArgs(ap, MessageType.Error, string.Format(Resources.strMissingInputQuantity, ap.InputQuantity)));
							A2LRECORD_LAYOUT rec = ap.RefRecordLayout;
							if (rec == null)
							{
								onParserMessage(new ParserEventArgs(ap, MessageType.Error, string.Format(Resources.strMissingRecordLayout, ap.RecordLayout)));
							}
							else if (rec.AxisPts[0] == null && rec.AxisRescaleX == null)
							{
								onParserMessage(new ParserEventArgs(rec, MessageType.Error, string.Format(Resources.strMissingAxisLayout, "X")));
							}
						}
						else if (node is A2LCOMPU_METHOD cm)
						{
							if (!string.IsNullOrEmpty(cm.Format))
							{
								Match m = A2LCOMPU_METHOD.FormatMatcher.Match(cm.Format);
								if (!m.Success || m.Value.Length != cm.Format.Length) // case "%4.2fNoKenn" or "% 3.1"
								{
									onParserMessage(new ParserEventArgs(cm, MessageType.Warning, string.Format(Resources.strInvalidFormatStr, cm.Format)));
								}
							}
							switch (cm.ConversionType)
							{
								case CONVERSION_TYPE.TAB_INTP:
								case CONVERSION_TYPE.TAB_NOINTP:
								case CONVERSION_TYPE.TAB_VERB:
									if (cm.RefCompuTab == null)
										onParserMessage(new ParserEventArgs(cm, MessageType.Error, string.Format(Resources.strMissingTabConversion, cm.CompuTabRef)));
									break;
								default:
									break;
							}
						}
						else if (node is A2LREFERENCE ar)
						{
							try
							{
								// Only ReferenceNotFoundException is turned into a message; other
								// exceptions go to the outer handler or out of the method.
								_ = ar.ReferencedNodes; // throws if a referenced object is not found
							}
							catch (ReferenceNotFoundException ex)
							{
								onParserMessage(new ParserEventArgs(node, MessageType.Error, ex.Message));
							}
						}
						else if (node is A2LVARIANT_CODING vc)
						{
							check_var_characteristics(vc);
						}
						else if (node is bravelia.ASAP2.XCP.A2LXCP_ON_CAN xoc)
						{
							// Each CAN identifier is checked on its own; unset identifiers are
							// skipped inside check_ext_canid.
							check_ext_canid(node, xoc.CANIDCmd);
							check_ext_canid(node, xoc.CANIDResp);
							check_ext_canid(node, xoc.CANIDBroadcast);
						}
						else if (node is bravelia.ASAP2.XCP.A2LXCP_DAQ_LIST_CAN_ID xc)
						{
							check_ext_canid(node, xc.CANId);
						}
						else if (node is bravelia.ASAP2.CCP.A2LCCP_TP_BLOB tp)
						{
							check_ext_canid(node, tp.CANIDCmd);
							check_ext_canid(node, tp.CANIDResp);
						}
						else if (node is bravelia.ASAP2.CCP.A2LCCP_QP_BLOB cq)
						{
							check_ext_canid(node, cq.CANId);
						}
						else if (node is A2LRECORD_LAYOUT_REF rlr)
						{
							A2LRECORD_LAYOUT rl = rlr.RefRecordLayout;
							if (rl == null)
							{
								onParserMessage(new ParserEventArgs(rlr, MessageType.Error, string.Format(Resources.strMissingRecordLayout, rlr.RecordLayout)));
							}
							if (node is A2LCHARACTERISTIC ch)
							{
								if (rl != null && rl.FncValues == null)
								{
									onParserMessage(new ParserEventArgs(rl, MessageType.Error, Resources.strMissingFncValuesInRecordLayout));
								}

								// Extended limits must enclose the normal limits; otherwise a
								// warning is given.
								if (ch.UpperLimitEx < ch.UpperLimit)
									onParserMessage(new ParserEventArgs(ch, MessageType.Warning, string.Format(Resources.strUpperLimitViolation, ch)));
								if (ch.LowerLimitEx > ch.LowerLimit)
									onParserMessage(new ParserEventArgs(ch, MessageType.Warning, string.Format(Resources.strLowerLimitViolation, ch)));

								var adList = ch.getNodeList<A2LAXIS_DESCR>(false);
								// Required axis descriptors by type: CURVE 1, MAP 2, CUBOID 3,
								// CUBE_4 4, CUBE_5 5. ASCII and VAL_BLK instead need a nonzero
								// Number or a MatrixDim; other types are not checked.
								switch (ch.CharType)
								{
									case CHAR_TYPE.ASCII:
									case CHAR_TYPE.VAL_BLK:
										if (ch.Number == 0 && ch.MatrixDim == null)
											onParserMessage(new ParserEventArgs(ch, MessageType.Error, string.Format(Resources.strMissingCountElements, ch)));
										break;
									case CHAR_TYPE.CURVE:
										if (adList.Count != 1)
											onParserMessage(new ParserEventArgs(ch, MessageType.Error, string.Format(Resources.strMissingAxisDesc, ch)));
										break;
									case CHAR_TYPE.MAP:
										if (adList.Count != 2)
											onParserMessage(new ParserEventArgs(ch, MessageType.Error, string.Format(Resources.strMissingAxisDesc, ch)));
										break;
									case CHAR_TYPE.CUBOID:
										if (adList.Count != 3)
											onParserMessage(new ParserEventArgs(ch, MessageType.Error, string.Format(Resources.strMissingAxisDesc, ch)));
										break;
									case CHAR_TYPE.CUBE_4:
										if (adList.Count != 4)
											onParserMessage(new ParserEventArgs(ch, MessageType.Error, string.Format(Resources.strMissingAxisDesc, ch)));
										break;
									case CHAR_TYPE.CUBE_5:
										if (adList.Count != 5)
											onParserMessage(new ParserEventArgs(ch, MessageType.Error, string.Format(Resources.strMissingAxisDesc, ch)));
										break;
								}
								if (rl != null)
								{
									// The i-th axis descriptor maps to record-layout axis i,
									// labelled X, Y, Z, 4 and 5. Only STD_AXIS needs its own
									// layout entry.
									for (int i = 0; i < adList.Count; ++i)
									{
										var axis = adList[i];
										if (axis.AxisType == AXIS_TYPE.STD_AXIS && rl.AxisPts[i] == null)
											onParserMessage(new ParserEventArgs(rl, MessageType.Error, string.Format(Resources.strMissingAxisLayout, i == 0 ? "X" : i == 1 ? "Y" : i == 2 ? "Z" : i == 3 ? "4" : "5")));
									}
								}
							}
						}
						else if (node is A2LSTRUCTURE_COMPONENT sc)
						{
							if (sc.RefTypedef == null)
								onParserMessage(new ParserEventArgs(sc, MessageType.Error, string.Format(Resources.strMissingTypedef, sc.TypedefName)));
						}
					}
				}
				catch (ArgumentNullException e)
				{
					onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strNullArgumentErr, e.Message)));
				}
			}
			onParserMessage(new ParserEventArgs(m_Project, MessageType.Information, string.Format(Resources.strNodeCompletedMsg, count, (TimeBase.Elapsed - startTime).TotalMilliseconds)));
		}

		/// <summary>
		/// Criteria are collected by name with case-sensitive default comparison; a later duplicate
		/// name replaces the earlier one. The check uses m_Project.CharDict, so it must run after
		/// onParsingCompleted.
		/// </summary>
		private void check_var_characteristics(A2LVARIANT_CODING node)
		{
			var dict = new Dictionary<string, A2LVAR_CRITERION>();
			foreach (A2LVAR_CRITERION crit in node.enumChildNodes<A2LVAR_CRITERION>())
			{
				dict[crit.Name] = crit;
				if (!string.IsNullOrEmpty(crit.VarSelectionCharacteristic) && crit.RefVarSelectionCharacteristic == null)
				{
					onParserMessage(new ParserEventArgs(crit, MessageType.Warning, string.Format(Resources.strMissingVarSelectionCharacteristic, crit.VarSelectionCharacteristic)));
				}
				if (!string.IsNullOrEmpty(crit.VarMeasurement) && crit.RefVarMeasurement == null)
				{
					onParserMessage(new ParserEventArgs(crit, MessageType.Warning, string.Format(Resources.strMissingVarMeasurement, crit.VarMeasurement)));
				}
				// A criterion that resolves both a measurement and a selection characteristic is
				// warned about.
				if (crit.RefVarMeasurement != null && crit.RefVarSelectionCharacteristic != null)
				{
					onParserMessage(new ParserEventArgs(crit, MessageType.Warning, string.Format(Resources.strVarMeasurementSelection, crit.VarMeasurement, crit.VarSelectionCharacteristic)));
				}
			}
			var charList = node.getNodeList<A2LVAR_CHARACTERISTIC>(false);
			foreach (var cur in charList)
			{
				if (!m_Project.CharDict.ContainsKey(cur.Name))
				{
					onParserMessage(new ParserEventArgs(cur, MessageType.Error, string.Format(Resources.strMissingVarCharacteristic, cur.Name)));
				}
				// Each criterion value a characteristic lists must name a criterion of this
				// variant coding.
				foreach (string criteria in cur.CriterionValues)
				{
					if (!dict.ContainsKey(criteria))
					{
						onParserMessage(new ParserEventArgs(cur, MessageType.Error, string.Format(Resources.strMissingCriterion, criteria)));
					}
				}
			}
			foreach (A2LVAR_FORBIDDEN_COMB combo in node.enumChildNodes<A2LVAR_FORBIDDEN_COMB>())
			{
				// Each forbidden-combination entry must name an existing criterion and one of that
				// criterion's values.
				foreach (var kv in combo.ForbiddenDict)
				{
					if (!dict.TryGetValue(kv.Key, out var crit))
					{
						onParserMessage(new ParserEventArgs(combo, MessageType.Error, string.Format(Resources.strMissingCriterion, kv.Key)));
					}
					else if (!crit.CriterionValues.Contains(kv.Value))
					{
						onParserMessage(new ParserEventArgs(crit, MessageType.Error, string.Format(Resources.strMissingCriterionValue, kv.Value)));
					}
				}
			}
		}

		private void check_ext_canid(A2LNODE node, uint canId)
		{
			// uint.MaxValue marks an identifier that was never set.
			if (canId == uint.MaxValue)
				return; // skip non initialized
			// Bit 31 flags an extended identifier, and the low 29 bits hold the identifier. A
			// standard identifier must fit in 11 bits: 0x800 is reported, while 0x80000800 passes.
			bool isExtendedId = (canId & 0x8000_0000) > 0;
			uint id = canId & 0x1FFFFFFF;
			if (!isExtendedId && id > 0x7FF)
			{
				onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Resources.strWrongExtCANIdDef, canId)));
			}
		}

		private bool onParsingCompleted(int lines, uint time_consumption)
		{
			// Success needs a PROJECT node and a positive line count. A missing MODULE also fails,
			// while a missing MOD_PAR only warns.
			bool result = (m_Project != null && lines > 0);
			if (!result)
			{
				onParserMessage(new ParserEventArgs(null, MessageType.Error, Resources.strNotAnA2LFile));
			}
			else
			{
				A2LMODULE module;
				if ((module = m_Project.getNode<A2LMODULE>(false)) == null)
				{
					onParserMessage(new ParserEventArgs(m_Project, MessageType.Error, Resources.strInvalidPrjMissingModule));
					return false;
				}
				else
				{
					if (module.getNode<A2LMOD_PAR>(false) == null)
					{
						onParserMessage(new ParserEventArgs(m_Project, MessageType.Warning, string.Format(Resources.strPrjMissingModPar, Extensions.AppName)));
					}
				}
				// The project receives the parser's dictionaries. The post-passes and
				// check_var_characteristics rely on these assignments.
				m_Project.MeasDict = MeasurementDict;
				m_Project.CharDict = ChararacteristicsDict;
				m_Project.RecLayDict = RecordLayoutDict;
				m_Project.FuncDict = FunctionDict;
				m_Project.GroupDict = GroupDict;
				m_Project.CompDict = CompuMethodDict;
				m_Project.CompTabDict = CompuTabDict;
				m_Project.CompVTabDict = CompuVTabDict;
				m_Project.CompVTabRangeDict = CompuVTabRangeDict;
				m_Project.UnitDict = UnitDict;
				m_Project.VirtualDict = VirtualDict;
				m_Project.BlobDict = BlobDict;
				m_Project.TypeDefDict = TypeDefDict;
				m_Project.InstanceDict = InstanceDict;
				m_Project.TransformerDict = TransformerDict;
				m_Project.FormulaDict = FormulaDict;
			}
			// Reports "Unknown" as the version when no ASAP2_VERSION was read; this message is
			// sent on failure as well.
			onParserMessage(new ParserEventArgs(m_Project, MessageType.Information, string.Format(Resources.strParsingCompleted, MajorVersion > -1 ? $"{MajorVersion}.{MinorVersion}" : "Unknown", lines, MaxBegin, time_consumption)));

			return result;
		}

		private void throwNonCompliantException(string logmsg)
		{
			// m_Project is cleared before throwing, so no partly built project remains.
			m_Project = null;
			throw new NonCompliantException(logmsg);
		}

		private void throwNonCompliantException(int line, string logmsg)
		{
			// Turns a zero-based line index into the one-based number shown to users.
			throwNonCompliantException(string.Format("Line {0}: {1}", line + 1, logmsg));
		}

		/// <summary>
		/// Reads up to five consecutive integer tokens starting at i and leaves i after the last
		/// one read. It stops at the first token that is not an integer and returns null if none
		/// was read. For example, ["3","4","X"] with i 0 gives [3,4] and i 2.
		/// </summary>
		internal static int[] parseIntArray(ref int i, ref List<string> tokenList)
		{
			var list = new List<int>();
			long li = 0;
			while (list.Count < 5 && i < tokenList.Count)
			{
				if (!Extensions.tryParse2IntVal(tokenList[i], ref li))
					break;
				list.Add((int)li);
				++i;
			}
			return list.Count > 0 ? list.ToArray() : null;
		}

		/// <summary>
		/// Checks ASCII only. The first character must be a letter or underscore; later ones may
		/// also be digits, brackets or dots. "a.b[0]" passes and "1abc" fails.
		/// </summary>
		private static bool isValidIdentifier(string name)
		{
			if (string.IsNullOrEmpty(name))
				return false;
			bool result = true;
			for (int i = 0; result && i < name.Length; ++i)
			{
				char c = name[i];
				if (i > 0)
				{
					result = (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9')
						  || (c == '_' || c == ']' || c == '[') || c == '.';
				}
				else
				{
					result = (c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || c == '_';
				}
			}
			return result;
		}

		/// <summary>
		/// Adding an existing name throws ArgumentException, which becomes a warning and a false
		/// result, and the caller then removes the node from the tree. Kinds not listed are not
		/// stored and return true.
		/// </summary>
		private bool storeNodeToDictionary(A2LNODE node)
		{
			A2LType type = node.Type;
			try
			{
				switch (type)
				{
					case A2LType.MEASUREMENT:
						MeasurementDict.Add(node.Name, node as A2LMEASUREMENT);
						break;
					case A2LType.AXIS_PTS:
					case A2LType.CHARACTERISTIC:
						ChararacteristicsDict.Add(node.Name, node as A2LRECORD_LAYOUT_REF);
						break;
					case A2LType.FUNCTION:
						FunctionDict.Add(node.Name, node as A2LFUNCTION);
						break;
					case A2LType.GROUP:
						GroupDict.Add(node.Name, node as A2LGROUP);
						break;
					case A2LType.COMPU_METHOD:
						CompuMethodDict.Add(node.Name, node as A2LCOMPU_METHOD);
						break;
					case A2LType.COMPU_TAB:
						CompuTabDict.Add(node.Name, node as A2LCOMPU_TAB);
						break;
					case A2LType.COMPU_VTAB:
						CompuVTabDict.Add(node.Name, node as A2LCOMPU_VTAB);
						break;
					case A2LType.COMPU_VTAB_RANGE:
						CompuVTabRangeDict.Add(node.Name, node as A2LCOMPU_VTAB_RANGE);
						break;
					case A2LType.RECORD_LAYOUT:
						RecordLayoutDict.Add(node.Name, node as A2LRECORD_LAYOUT);
						break;
					case A2LType.UNIT:
						UnitDict.Add(node.Name, node as A2LUNIT);
						break;
					case A2LType.BLOB:
						BlobDict.Add(node.Name, node as A2LBLOB);
						break;
					case A2LType.TYPEDEF_STRUCTURE:
					case A2LType.TYPEDEF_BLOB:
					case A2LType.TYPEDEF_MEASUREMENT:
					case A2LType.TYPEDEF_AXIS:
					case A2LType.TYPEDEF_CHARACTERISTIC:
						TypeDefDict.Add(node.Name, node as A2LTYPEDEF);
						break;
					case A2LType.INSTANCE:
						InstanceDict.Add(node.Name, node as A2LINSTANCE);
						break;
					case A2LType.TRANSFORMER:
						TransformerDict.Add(node.Name, node as A2LTRANSFORMER);
						break;
					default:
						break;
				}
				return true;
			}
			catch (ArgumentException)
			{
				onParserMessage(new ParserEventArgs(m_Project, MessageType.Warning, string.Format(Resources.strRefAlreadyExisting, node.Type.ToString(), node.Name)));
				return false;
			}
		}

		/// <summary>
		/// Public, so nodes report through the parser. Warnings and errors are counted even when no
		/// handler is attached.
		/// </summary>
		public void onParserMessage(ParserEventArgs e)
		{
			switch (e.Type)
			{
				case MessageType.Warning:
					++CountWarnings;
					break;
				case MessageType.Error:
					++CountErrors;
					break;
				default:
					break;
			}
			ParserMessage?.Invoke(this, e);
		}

		/// <summary>
		/// Names a file the user should look at (the code of formulas that did not compile).
		/// </summary>
		internal void showFile(string fileName)
			=> onParserMessage(new ParserEventArgs(m_Project, MessageType.Information, fileName));

		private void onProgressChanged(A2LParserProgressEventArgs e)
			=> ProgressChanged?.Invoke(this, e);

		/// <summary>
		/// Deletes the temp-file copy and any additional temp file; a failed delete is ignored.
		/// </summary>
		public void Dispose()
		{
			if (!string.IsNullOrEmpty(TmpFileName) && File.Exists(TmpFileName))
			{
				try
				{
					File.Delete(TmpFileName);
				}
				catch
				{
				}
			}
			if (!string.IsNullOrEmpty(AdditionalTmpFileName) && File.Exists(AdditionalTmpFileName))
			{
				try
				{
					File.Delete(AdditionalTmpFileName);
				}
				catch
				{
				}
			}
		}

		/// <summary>
		/// None is between tokens, Comment inside a block comment and LineComment until the line
		/// break. InString is inside quotes, StringEnd just after a closing quote while a doubled
		/// quote is still possible, and Token inside a bare word.
		/// </summary>
		private enum TokenState
		{
			None = 0,
			Comment = 1,
			LineComment = 2,
			InString = 3,
			StringEnd = 4,
			Token = 6
		}

		/// <summary>
		/// State of one open node: the node, its raw text when unsupported, and the index in the
		/// shared token list where its tokens begin. m_EmptyInfo is one shared instance with a null
		/// Node, used for top level.
		/// </summary>
		private sealed class NodeInfo
		{
			internal A2LNODE Node;
			internal StringBuilder Comment;
			internal int LineIndex;
			internal static NodeInfo m_EmptyInfo = new NodeInfo();

			private NodeInfo()
			{
			}

			internal NodeInfo(A2LNODE rootNode, int lineIndex)
			{
				Node = rootNode; LineIndex = lineIndex;
			}

			internal void AppendToComment(char cur)
			{
				if (Comment == null)
					Comment = new StringBuilder();
				Comment.Append(cur);
			}
		}
	}
}
