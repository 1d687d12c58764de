using System.Collections;
using System.IO;
using System.Reflection;
using Garviria.ComWrapper;
using Xunit;

public class OutlookMessageTests
{
	static object Field(object o, string name)
	{
		return o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
	}

	[Fact]
	public void ComposedMessageKeepsRecipientsAndACopyOfEachAttachment()
	{
		var message = new OutlookMessage { From = "me@example.org", Subject = "Minutes" };
		message.AddTo("a@example.org");
		message.AddCc("b@example.org");
		message.AddBcc("c@example.org");
		var data = new byte[] { 1, 2, 3, 4, 5 };
		using (var stream = new MemoryStream(data))
			message.AddAttachment("minutes.bin", stream);

		Assert.Equal("Minutes", message.Subject);
		Assert.Equal(new[] { "a@example.org" }, ((ArrayList)Field(message, "m_pTo")).ToArray());
		Assert.Equal(new[] { "b@example.org" }, ((ArrayList)Field(message, "m_pCc")).ToArray());
		Assert.Equal(new[] { "c@example.org" }, ((ArrayList)Field(message, "m_pBcc")).ToArray());

		// The attachment was read when added, so it survives its stream being closed.
		var attachment = ((ArrayList)Field(message, "m_pAttachments"))[0];
		string path = Path.GetTempFileName();
		attachment.GetType().GetMethod("SaveData").Invoke(attachment, new object[] { path });
		Assert.Equal(data, File.ReadAllBytes(path));
		File.Delete(path);
	}

	[Fact]
	public void AttachmentIsReadFromTheStreamsPosition()
	{
		var message = new OutlookMessage();
		using (var stream = new MemoryStream(new byte[] { 9, 9, 1, 2, 3 }))
		{
			stream.Position = 2;
			message.AddAttachment("part.bin", stream);
		}

		var attachment = ((ArrayList)Field(message, "m_pAttachments"))[0];
		string path = Path.GetTempFileName();
		attachment.GetType().GetMethod("SaveData").Invoke(attachment, new object[] { path });
		Assert.Equal(new byte[] { 1, 2, 3 }, File.ReadAllBytes(path));
		File.Delete(path);
	}
}
