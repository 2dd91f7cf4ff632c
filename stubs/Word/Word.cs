//
//  Plain stand-in for Microsoft Word's automation objects (Word is a host program and is not
//  rebuilt here). CreateObject("Word.Application") makes Application by its full name.
//  A document is a plain text file; its bookmarks (name, start, end) are kept in the file
//  <document>.bookmarks beside it. SaveAs with wdFormatRTF writes the text as RTF.
//
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;

namespace Word
{
	public enum WdSaveFormat
	{
		wdFormatDocument = 0,
		wdFormatRTF = 6
	}

	public class Application
	{
		private bool quit;
		private bool visible;
		private Documents documents;
		private Range selection;
		private Document activeDocument;

		public Application()
		{
			documents = new Documents(this);
		}

		public bool Visible
		{
			get
			{
				Check();
				return visible;
			}
			set
			{
				Check();
				visible = value;
			}
		}

		public Documents Documents
		{
			get
			{
				Check();
				return documents;
			}
		}

		public Document ActiveDocument
		{
			get
			{
				Check();
				return activeDocument;
			}
			internal set
			{
				activeDocument = value;
			}
		}

		/// <summary>
		/// The selected range; an empty range until something is selected.
		/// </summary>
		public Range Selection
		{
			get
			{
				Check();
				if (selection == null)
				{
					selection = new Range(activeDocument, 0, 0);
				}
				return selection;
			}
			internal set
			{
				selection = value;
			}
		}

		public void Quit()
		{
			Check();
			quit = true;
		}

		/// <summary>
		/// Once Word has quit, every call fails as the automation of a closed Word does.
		/// </summary>
		internal void Check()
		{
			if (quit)
			{
				throw new COMException("The RPC server is unavailable.", unchecked((int)0x800706BA));
			}
		}
	}

	public class Documents
	{
		private Application application;

		internal Documents(Application owner)
		{
			application = owner;
		}

		public Document Open(string FileName)
		{
			application.Check();
			Document opened = new Document(application, Path.GetFullPath(FileName));
			application.ActiveDocument = opened;
			application.Selection = null;
			return opened;
		}
	}

	public class Document
	{
		private Application application;
		private string path;
		private WdSaveFormat format = WdSaveFormat.wdFormatDocument;
		private Bookmarks bookmarks;
		internal string text;

		internal Document(Application owner, string FileName)
		{
			application = owner;
			path = FileName;
			text = File.ReadAllText(FileName);
			bookmarks = new Bookmarks(this);
			if (File.Exists(FileName + ".bookmarks"))
			{
				foreach (string line in File.ReadAllLines(FileName + ".bookmarks"))
				{
					string[] parts = line.Split('\t');
					bookmarks.list.Add(new Bookmark(this, parts[0], Convert.ToInt32(parts[1]), Convert.ToInt32(parts[2])));
				}
			}
		}

		internal Application Application
		{
			get
			{
				return application;
			}
		}

		public Bookmarks Bookmarks
		{
			get
			{
				application.Check();
				return bookmarks;
			}
		}

		public Range Range
		{
			get
			{
				application.Check();
				return new Range(this, 0, text.Length);
			}
		}

		public Range Content
		{
			get
			{
				return Range;
			}
		}

		public void Save()
		{
			application.Check();
			if (format == WdSaveFormat.wdFormatRTF)
			{
				File.WriteAllText(path, ToRtf(text), Encoding.ASCII);
				return;
			}
			File.WriteAllText(path, text);
			List<string> lines = new List<string>();
			foreach (Bookmark mark in bookmarks.list)
			{
				lines.Add(mark.Name + "\t" + mark.start + "\t" + mark.end);
			}
			File.WriteAllLines(path + ".bookmarks", lines.ToArray());
		}

		public void SaveAs(string FileName, WdSaveFormat FileFormat)
		{
			application.Check();
			path = Path.GetFullPath(FileName);
			format = FileFormat;
			Save();
		}

		public void Close(bool SaveChanges)
		{
			if (SaveChanges)
			{
				Save();
			}
			if (application.ActiveDocument == this)
			{
				application.ActiveDocument = null;
				application.Selection = null;
			}
		}

		private static string ToRtf(string plain)
		{
			StringBuilder rtf = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl{\\f0 Arial;}}\\f0 ");
			foreach (char c in plain.Replace("\r\n", "\n"))
			{
				if (c == '\\' || c == '{' || c == '}')
				{
					rtf.Append('\\').Append(c);
				}
				else if (c == '\n' || c == '\r')
				{
					rtf.Append("\\par\n");
				}
				else if (c > 127)
				{
					rtf.Append("\\u").Append((int)c).Append('?');
				}
				else
				{
					rtf.Append(c);
				}
			}
			return rtf.Append('}').ToString();
		}
	}

	public class Range
	{
		private Document document;
		private Find find;
		internal int start;
		internal int end;

		internal Range(Document owner, int first, int last)
		{
			document = owner;
			start = first;
			end = last;
			find = new Find(this);
		}

		public int Start
		{
			get
			{
				return start;
			}
		}

		public string Text
		{
			get
			{
				return document == null ? "" : document.text.Substring(start, end - start);
			}
		}

		public Find Find
		{
			get
			{
				return find;
			}
		}

		public void Select()
		{
			document.Application.Selection = new Range(document, start, end);
		}
	}

	public class Find
	{
		private Range range;
		private string text;
		private bool forward = true;
		private int highlight;
		private bool found;

		internal Find(Range owner)
		{
			range = owner;
		}

		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				text = value;
			}
		}

		public bool Forward
		{
			get
			{
				return forward;
			}
			set
			{
				forward = value;
			}
		}

		public int Highlight
		{
			get
			{
				return highlight;
			}
			set
			{
				highlight = value;
			}
		}

		public bool Found
		{
			get
			{
				return found;
			}
		}

		/// <summary>
		/// Looks for the text inside the range; on a match the range is moved onto it.
		/// </summary>
		public bool Execute(string FindText)
		{
			text = FindText;
			string inRange = range.Text;
			int at = forward ? inRange.IndexOf(FindText, StringComparison.Ordinal) : inRange.LastIndexOf(FindText, StringComparison.Ordinal);
			found = FindText.Length > 0 && at >= 0;
			if (found)
			{
				range.start += at;
				range.end = range.start + FindText.Length;
			}
			return found;
		}
	}

	public class Bookmarks : IEnumerable
	{
		private Document document;
		internal List<Bookmark> list = new List<Bookmark>();

		internal Bookmarks(Document owner)
		{
			document = owner;
		}

		/// <summary>
		/// Bookmarks the current Selection under the given name.
		/// </summary>
		public Bookmark Add(string Name)
		{
			Range selected = document.Application.Selection;
			list.RemoveAll(delegate(Bookmark mark) { return mark.Name == Name; });
			Bookmark added = new Bookmark(document, Name, selected.start, selected.end);
			list.Add(added);
			return added;
		}

		/// <summary>
		/// Walks a copy, so that a bookmark may be deleted during the walk.
		/// </summary>
		public IEnumerator GetEnumerator()
		{
			return list.ToArray().GetEnumerator();
		}
	}

	public class Bookmark
	{
		private Document document;
		private string name;
		internal int start;
		internal int end;

		internal Bookmark(Document owner, string Name, int first, int last)
		{
			document = owner;
			name = Name;
			start = first;
			end = last;
		}

		public string Name
		{
			get
			{
				return name;
			}
		}

		public int Start
		{
			get
			{
				return start;
			}
		}

		public Range Range
		{
			get
			{
				return new Range(document, start, end);
			}
		}

		public void Select()
		{
			Range.Select();
		}

		public void Delete()
		{
			document.Bookmarks.list.Remove(this);
		}
	}
}
