using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace DocumentControl.Tests
{
	public class DocManagerTests
	{
		[Fact]
		public void StartShowsTheTrialAndTheBooksAndCountsTheUse()
		{
			using (Session s = new Session())
			{
				Assert.Equal(new[] { "This is a trial version." }, s.Seen);
				Assert.NotNull(s.Node("All Books/Plans/Roads/Bridge"));
				Assert.Contains("v=\"441\"", s.Saved);
			}
		}
	}
}
