using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

public partial class Page
{
	// == image (issue 5) ==
	protected int ReadMonochromeBMP() {
		throw new NotImplementedException();
	}

	public void Clean() {
		throw new NotImplementedException();
	}

	public unsafe void MakeFile(sbyte* fileName, string fileType) {
		throw new NotImplementedException();
	}

	// == recognition (issue 6) ==
	public void Recognize() {
		throw new NotImplementedException();
	}

	protected string[] GetID(string path) {
		throw new NotImplementedException();
	}
}
