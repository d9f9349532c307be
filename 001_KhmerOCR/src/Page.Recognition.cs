using System;
using System.IO;
using System.Windows.Forms;

public partial class Page
{
	/// <summary>
	/// Writes the feature vectors of every character, line by line, as one HTK parameter file
	/// under Recognizers\Data, lists them in reading order in Recognizers\Data\List.scp, runs
	/// HVite on that list and maps its result into FullText. Segment and every SegmentCharacter
	/// must have run, and SetProgressHandler must have been called. A stop signal ends the
	/// extraction: only the characters written so far are recognised and mapped.
	/// </summary>
	public void Recognize() {

		string dataPath = Application.StartupPath + "\\Recognizers\\Data";
		string listFile = dataPath + "\\List.scp";
		int total = 0;
		int done = 0;
		int i;
		int j;
		bool stopped = false;

		FullText = "";
		Directory.CreateDirectory(dataPath);
		Directory.CreateDirectory(Application.StartupPath + "\\Recognizers\\HTK\\Lab");

		for (i = 0; i < numberOfLines; i++) {
			total += lineData[i].GetNumberOfCharacter();
		}

		StreamWriter list = new StreamWriter(listFile);
		for (i = 0; i < numberOfLines && !stopped; i++) {
			for (j = 0; j < lineData[i].GetNumberOfCharacter(); j++) {
				Page.mutex.WaitOne();
				stopped = (Stop == "True");
				Page.mutex.ReleaseMutex();
				if (stopped) {
					break;
				}
				string file = dataPath + "\\" + done.ToString("D5") + ".fea";
				WriteParameterFile(file, lineData[i].GetFeatureVectors(j));
				list.WriteLine(file);
				done++;
				ProgressWorker.ReportProgress(done * 100 / total);
			}
		}
		list.Close();

		if (done > 0) {
			CallHVite(Application.StartupPath + "\\Recognizers\\HTK", listFile);
			Mapping();
		}
	}

	/// <summary>
	/// HTK parameter file: a big-endian header (sample count, sample period of 10 ms in 100 ns
	/// units, bytes per sample, parameter kind USER = 9), then the samples as big-endian floats.
	/// </summary>
	private static void WriteParameterFile(string file, float[][] vectors) {

		int size = (vectors.Length > 0) ? vectors[0].Length * 4 : 0;
		BinaryWriter writer = new BinaryWriter(new FileStream(file, FileMode.Create, FileAccess.Write));
		byte[] header = new byte[12];
		byte[] bytes = BitConverter.GetBytes(vectors.Length);
		Array.Reverse(bytes);
		Array.Copy(bytes, 0, header, 0, 4);
		bytes = BitConverter.GetBytes(100000);
		Array.Reverse(bytes);
		Array.Copy(bytes, 0, header, 4, 4);
		header[8] = (byte) (size >> 8);
		header[9] = (byte) size;
		header[10] = 0;
		header[11] = 9;
		writer.Write(header);
		for (int i = 0; i < vectors.Length; i++) {
			for (int k = 0; k < vectors[i].Length; k++) {
				bytes = BitConverter.GetBytes(vectors[i][k]);
				Array.Reverse(bytes);
				writer.Write(bytes);
			}
		}
		writer.Close();
	}

	/// <summary>
	/// Reads a master label file as HVite writes it: "#!MLF!#", then for each parameter file a
	/// quoted name line, its label lines and ".". A label line is "start end label [score]" or
	/// just "label"; the labels are returned in file order.
	/// </summary>
	protected string[] GetID(string path) {

		System.Collections.ArrayList IDs = new System.Collections.ArrayList();
		StreamReader reader = new StreamReader(path);
		string line;
		double time;

		while ((line = reader.ReadLine()) != null) {
			line = line.Trim();
			if (line.Length == 0 || line == "#!MLF!#" || line == "." || line.StartsWith("\"")) {
				continue;
			}
			string[] fields = line.Split(new char[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
			if (fields.Length >= 3 && double.TryParse(fields[0], System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out time)) {
				IDs.Add(fields[2]);
			}
			else {
				IDs.Add(fields[0]);
			}
		}
		reader.Close();

		return (string[]) IDs.ToArray(typeof(string));
	}
}
