using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DocumentControl.Tests
{
	/// <summary>
	/// Starts DocManager on a store written into a fresh current folder, and answers its
	/// dialogs, in turn, through the forms that are open.
	/// </summary>
	public class Session : IDisposable
	{
		public const string Store = "<?xml version=\"1.0\" standalone=\"yes\"?><CT:All_Documents AllDir=\"All Documents\" Version=\"1.0\" xmlns:CT=\"JRT\"><Books v=\"{0}\">" +
			"<Book BookName=\"Plans\"><Chapter ChapterName=\"Roads\"><Page PageName=\"Bridge\" PageNameDelete=\"BridgeBM1\"><Document_Path>{1}</Document_Path><BookMark>BM1</BookMark></Page></Chapter></Book></Books></CT:All_Documents>";
		public readonly string Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		public readonly string Doc;
		public DocManager Window;
		public readonly List<string> Seen = new List<string>();
		private readonly Queue<Action<Form>> answers = new Queue<Action<Form>>();
		private readonly HashSet<Form> handled = new HashSet<Form>();
		private readonly Timer timer = new Timer();
		private readonly string oldFolder = Directory.GetCurrentDirectory();

		public Session(int uses = 440, bool start = true)
		{
			Directory.CreateDirectory(Folder);
			// Mono's file dialog opens on the desktop folder, and says so when there is none.
			Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory));
			Directory.SetCurrentDirectory(Folder);
			Doc = Path.Combine(Folder, "plan.doc");
			File.WriteAllText(Doc, "Roads and bridges of the north");
			Word.Document doc = new Word.Application().Documents.Open(Doc);
			Word.Range range = doc.Content;
			range.Find.Execute("bridges");
			range.Select();
			doc.Bookmarks.Add("BM1");
			doc.Save();
			File.WriteAllText("DocManage.idm", string.Format(Store, uses, Doc));
			timer.Interval = 50;
			timer.Tick += delegate { Answer(); };
			timer.Start();
			if (start)
			{
				Start();
			}
		}

		public void Start()
		{
			Window = new DocManager();
			Do(() => Window.Show(), Click("OK"));
		}

		public TreeView Tree { get { return Window.Controls.OfType<TreeView>().Single(); } }
		public RichTextBox Text { get { return (RichTextBox)Window.Controls.OfType<Panel>().Single().Controls.OfType<RichTextBox>().Single(); } }
		public ToolBar Tools { get { return Window.Controls.OfType<ToolBar>().Single(); } }
		public string Saved { get { return File.ReadAllText(Path.Combine(Folder, "DocManage.idm")); } }

		public XmlDocument Xml
		{
			get
			{
				XmlDocument xml = new XmlDocument();
				xml.Load(Path.Combine(Folder, "DocManage.idm"));
				return xml;
			}
		}

		/// <summary>The node at the path of texts below the tree's top, as "All Books/Plans/Roads".</summary>
		public TreeNode Node(string path)
		{
			TreeNodeCollection nodes = Tree.Nodes;
			TreeNode found = null;
			foreach (string text in path.Split('/'))
			{
				found = nodes.Cast<TreeNode>().FirstOrDefault(n => n.Text == text);
				if (found == null)
				{
					return null;
				}
				nodes = found.Nodes;
			}
			return found;
		}

		public void Select(string path)
		{
			Tree.SelectedNode = Node(path);
			Raise(Tree, "OnClick", EventArgs.Empty);
		}

		/// <summary>The menu item at the path of texts, as "File/Open/Word Doc".</summary>
		public MenuItem Menu(string path)
		{
			Menu menu = Window.Menu;
			foreach (string text in path.Split('/'))
			{
				menu = menu.MenuItems.Cast<MenuItem>().First(m => m.Text.Replace("&", "") == text);
			}
			return (MenuItem)menu;
		}

		/// <summary>Runs the action, answering the dialogs it opens with the given steps in turn.</summary>
		public void Do(Action action, params Action<Form>[] steps)
		{
			foreach (Action<Form> step in steps)
			{
				answers.Enqueue(step);
			}
			// Mono shows the same file dialog form each time.
			handled.Clear();
			action();
			for (int i = 0; i < 300 && (i < 5 || answers.Count > 0); i++)
			{
				Application.DoEvents();
				System.Threading.Thread.Sleep(10);
			}
			Assert.Empty(answers);
		}

		public void Pick(string path, params Action<Form>[] steps)
		{
			Do(() => Menu(path).PerformClick(), steps);
		}

		public void Popup(string item, params Action<Form>[] steps)
		{
			Do(() => Tree.ContextMenu.MenuItems.Cast<MenuItem>().First(m => m.Text.Replace("&", "") == item).PerformClick(), steps);
		}

		public void Tool(int index, params Action<Form>[] steps)
		{
			Do(() => Raise(Tools, "OnButtonClick", new ToolBarButtonClickEventArgs(Tools.Buttons[index])), steps);
		}

		public static object Raise(object target, string method, params object[] args)
		{
			return target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).Invoke(target, args);
		}

		public static object Field(object target, string name)
		{
			return target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(target);
		}

		private void Answer()
		{
			foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
			{
				if (form != Window && form.Visible && handled.Add(form))
				{
					FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic);
					Seen.Add(text == null ? form.Text : (string)text.GetValue(form));
					if (answers.Count == 0)
					{
						form.Close();
					}
					else
					{
						answers.Dequeue()(form);
					}
				}
			}
		}

		public static IEnumerable<Control> All(Control parent)
		{
			return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(All(c)));
		}

		/// <summary>Presses the button that reads the given text.</summary>
		public static Action<Form> Click(string button)
		{
			return form => All(form).OfType<Button>().First(b => b.Text.Replace("&", "") == button).PerformClick();
		}

		/// <summary>Types the texts into the form's text boxes, top to bottom, and presses OK.</summary>
		public static Action<Form> Type(params string[] texts)
		{
			return form =>
			{
				TextBox[] boxes = All(form).OfType<TextBox>().OrderBy(b => b.Top).ToArray();
				for (int i = 0; i < texts.Length; i++)
				{
					boxes[i].Text = texts[i];
				}
				Click("OK")(form);
			};
		}

		/// <summary>Records the texts of the form's labels, text boxes and list rows, and closes it.</summary>
		public static Action<Form> Read(List<string> texts)
		{
			return form =>
			{
				texts.Add(form.Text);
				texts.AddRange(All(form).Where(c => c is Label || c is TextBox).Select(c => c.Text));
				foreach (ListView list in All(form).OfType<ListView>())
				{
					texts.Add(string.Join("|", list.Columns.Cast<ColumnHeader>().Select(c => c.Text)));
					texts.AddRange(list.Items.Cast<ListViewItem>().Select(i => i.SubItems[0].Text + "|" + i.SubItems[1].Text));
				}
				form.Close();
			};
		}

		/// <summary>Answers a file dialog with the given file.</summary>
		public static Action<Form> Open(string path)
		{
			return form =>
			{
				form.ActiveControl.Text = path;
				Click("Open")(form);
			};
		}

		public void Dispose()
		{
			timer.Dispose();
			foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
			{
				form.Dispose();
			}
			Directory.SetCurrentDirectory(oldFolder);
			Directory.Delete(Folder, true);
		}
	}
}
