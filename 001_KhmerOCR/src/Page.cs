/*
 * Turns a monochrome page image into text. The constructors call ReadMonochromeBMP and return its
 * status through a pointer. IdentifyTextMargin and RemoveNoiseFromMargin find and blank the border
 * around the inked area. Segment cuts the page into Line bands, and SegmentCharacter splits one
 * band into characters. CallHVite runs the external HVite recognizer, then Mapping reads its IDs,
 * corrects each one by its character's width, reorders them within each line by vertical overlap,
 * and converts them into FullText through the prerequisite tables. Both pixel-count profiles live
 * in unmanaged buffers that the margin and segmentation code share, and IdentifyTextMargin returns
 * -1 until NoiseIsSmoothed is set.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Threading;
using System.Diagnostics;
using System.ComponentModel;

public partial class Page : IDisposable {

    /// <summary>
    /// ANSI copy of the image path in unmanaged memory. Each constructor allocates it and Dispose
    /// frees it.
    /// </summary>
    private unsafe sbyte* FileName;

	// Active image
	private Box Data;
	/// <summary>
	/// Equals lineData.Length after Segment and stays 0 before it. SortByLimonOrder loops over this
	/// many lines.
	/// </summary>
	private int numberOfLines;
	/// <summary>
	/// Segment grows this by one element per band. Each Line is disposed when Segment runs again
	/// and in Dispose.
	/// </summary>
	private Line[] lineData;

	// Content of image
	private int Width;
	/// <summary>
	/// Data is addressed as (row, column), with rows below Height and columns below Width, as the
	/// profile loops show.
	/// </summary>
	private int Height;

	/// <summary>
	/// Passed unchanged to the constructor of every Line that Segment creates.
	/// </summary>
	private int FrameSizeX;
	private int FrameSizeY;

	/// <summary>
	/// Lookup tables used by Mapping and its helpers (Code, Elim, IdDescription, Verif,
	/// ParentSupport). Dispose disposes them and the object itself, so one Prerequisite shared by
	/// several pages is disposed along with the first page.
	/// </summary>
	private Prerequisite prerequisite;
	/// <summary>
	/// Region-label grid indexed [row, column], in which a cell holds its region number. Only
	/// GetRegion, RowIntensity and ColIntensity read it.
	/// </summary>
	private int[,] Labels;
	/// <summary>
	/// Per-column counts of set pixels, Width ints in unmanaged memory. HeightIntensity holds the
	/// per-row counts, Height ints. Both are null until computed.
	/// </summary>
	private unsafe int* WidthIntensity;
	private unsafe int* HeightIntensity;
	/// <summary>
	/// IdentifyTextMargin refuses to run while this is false, and ContainNoise reports its
	/// negation.
	/// </summary>
	private bool NoiseIsSmoothed;
	/// <summary>
	/// Columns below LeftMargin and from RightMargin on, and rows below TopMargin and from
	/// BottomMargin on, are what RemoveNoiseFromMargin blanks. All four are 0 until
	/// IdentifyTextMargin sets them.
	/// </summary>
	private int LeftMargin;
	private int RightMargin;
	private int TopMargin;
	private int BottomMargin;
	/// <summary>
	/// Starts null and is built only by Mapping through string appends. A null string concatenates
	/// as empty.
	/// </summary>
	private string FullText;
	/// <summary>
	/// Holds the text "False" or "True". SendStopSignal sets it under the static mutex.
	/// </summary>
	protected string Stop;
	protected ToolStripStatusLabel statusLabel;
	protected BackgroundWorker ProgressWorker;
	/// <summary>
	/// Static, and each constructor replaces it with a new Mutex, so every Page uses the mutex of
	/// the most recently constructed one.
	/// </summary>
	public static Mutex mutex;

	/// <summary>
	/// Builds the HVite command line from htkPath, starts the process and blocks until it exits.
	/// Mapping reads Lab\Result.mlf under the application's Recognizers\HTK folder, so the output
	/// is found only when htkPath names that folder.
	/// </summary>
	protected void CallHVite(string htkPath, string filelist) {

		string path = htkPath + "\\Bin\\HVite.exe";

		ProcessStartInfo startInfo = new ProcessStartInfo();
		startInfo.Verb = "open";
		startInfo.FileName = path;
		// Every path is wrapped in double quotes so that folders containing spaces stay single
		// arguments. The output label file, Lab\Result.mlf, is the one Mapping parses.
		startInfo.Arguments = "-T 1 -S " + "\"" + filelist + "\"" + " -H " + "\"" + htkPath + "\\Model\\Single.mmf" + "\""
			+ " -i " + "\"" + htkPath + "\\Lab\\Result.mlf" + "\""
			+ " -w " + "\"" + htkPath + "\\Def\\Net.slf" + "\"" + " "
			+ "\"" + htkPath + "\\Def\\Dict.txt" + "\"" + " "
			+ "\"" + htkPath + "\\Model\\Hmmlist.txt" + "\"";

		// The "open" verb is only honoured through shell execution, and the hidden window style
		// keeps the console from showing.
		startInfo.UseShellExecute = true;
		startInfo.WindowStyle = ProcessWindowStyle.Hidden;

		Process myProcess = Process.Start(startInfo);
		// Blocking here ensures the label file is complete before anything reads it. Close then
		// releases the process handle.
		myProcess.WaitForExit();
		myProcess.Close();
	}

	/// <summary>
	/// Wraps the phrase in quotes without escaping quotes inside it. For example, C:\a b becomes
	/// "C:\a b".
	/// </summary>
	protected string PlaceInDoubleQuote(string phrase) {

		string str = "\"";

		return str + phrase + str;
	}

	/// <summary>
	/// Four stages share FullText: width validation of each ID, reordering by SortByLimonOrder,
	/// conversion of IDs to characters with context rules, and a final pass that merges adjacent
	/// pairs. Needs lineData from Segment and character segmentation, prerequisite tables and a
	/// progress worker.
	/// </summary>
	protected void Mapping() {

		// Dictionaries
		string[] IDs = GetID(Application.StartupPath + "\\Recognizers\\HTK\\Lab\\Result.mlf");

		// Local variables
		int i;
		int j;
		int k;
		int lineIndex = 0;
		short[] ch;

		j = 0;

		for (i = 0; i < IDs.Length; i++) {
			Validate(ref IDs[i], lineData[lineIndex].GetCharacterData(j).GetWidth());
			j++;
			if (j == lineData[lineIndex].GetNumberOfCharacter()) {
				j = 0;
				lineIndex++;
			}
		}

		// Resets the progress bar, because SortByLimonOrder reports progress per line from here
		// on.
		ProgressWorker.ReportProgress(0);

		SortByLimonOrder(ref IDs);

		// Actual mapping
		int numberOfCharacterInaLine = 0;
		int numberOfConsonantAdjacent = 0;
		int VIT = 0;
		lineIndex = 0;

		if (0 < IDs.Length) {
			// PrevIndex and index always stay at VIT-1 and VIT+1, because all three are advanced
			// together, including the extra step taken when two IDs are merged.
			int PrevIndex = -1;
			int index = 1;
			do {

				// An ID that is missing from the Code table gives a single 0 code, which the
				// branches below skip when appending.
				ch = GetASCII(IDs[VIT]);

				// Determine the number of consonant adjacent
				if (GetIDType(IDs[VIT]) == 0) {
					numberOfConsonantAdjacent = ch.Length;
				}

				// Multi-code IDs: types 1 and 3 can wrap the following ID's first code between
				// their own first two codes. For example, codes {A,B} followed by an ID starting
				// with C produce "ACB".
				if (ch.Length > 1) {

					// Append the meaningfull character (more than one byte)
					switch (GetIDType(IDs[VIT])) {

		  			case 1:
						k = 0;
						// Only a type-1 ID listed in ParentSupport, and not the last ID, is
						// wrapped. A type-1 multi-code ID that fails either test appends nothing.
						while (k < prerequisite.ParentSupport.Length && string.Compare(IDs[VIT], prerequisite.ParentSupport[k]) != 0) {
							k++;
						}
						if (k < prerequisite.ParentSupport.Length && VIT < IDs.Length - 1) {
							FullText += (char) ch[0] + "";
							FullText += (char) GetASCII(IDs[index])[0] + "";
							FullText += (char) ch[1] + "";

							// The following ID has been consumed, so the indexes skip it and the
							// line count takes it into account. The common advance at the end of
							// the loop adds the step for this ID.
							VIT++;
							index++;
							PrevIndex++;
							numberOfCharacterInaLine++;
						}
						break;

		  			case 3:
						// A type-3 ID wraps the next ID only when that ID is type 0. Otherwise it
						// appends nothing.
						if (index < IDs.Length && GetIDType(IDs[index]) == 0) {
							FullText += (char) ch[0] + "";
							FullText += (char) GetASCII(IDs[index])[0] + "";
							FullText += (char) ch[1] + "";

							VIT++;
							index++;
							PrevIndex++;
							numberOfCharacterInaLine++;
						}
						break;

					default:
						// Appends each nonzero code in order. Zero codes come from "NA" entries
						// and add no character.
						for (k = 0; k < ch.Length; k++) {
							if (ch[k] != 0) {
								FullText += (char) ch[k];
							}
							else {
								FullText += "";
							}
						}

						// A multi-code ID of any type other than 0 clears the count, so the next
						// type-2 ID is appended normally rather than inserted.
						if (GetIDType(IDs[VIT]) != 0) {
							numberOfConsonantAdjacent = 0;
						}
						break;
					}
				}
				else {

					// Append the meaningfull character (just one byte)
					switch (GetIDType(IDs[VIT])) {

		  				case 1:
		  					// A single-code type-1 ID with code 0x3a depends on its neighbour. At
		  					// the first position the fixed ":" is appended. After a type-0 ID with
		  					// two codes it is inserted before the last character. After any other
		  					// type-0 ID it is appended. After a non-type-0 ID it adds nothing.
		  					if (ch[0] == 0x003a) {
								if (VIT > 0) {
									if (GetIDType(IDs[PrevIndex]) == 0) {
										if (GetASCII(IDs[PrevIndex]).Length == 2) {
											// Inserts before the final character, so "xy" plus c
											// becomes "xcy".
											string substr = FullText.Substring(FullText.Length - 1);
											string str = FullText.Remove(FullText.Length - 1);
											if (ch[0] != 0) {
												FullText = str + ((char) ch[0]) + substr;
											}
											else {
												FullText = str + "" + substr;
											}
										}
										else {
											if (ch[0] != 0) {
												FullText += (char) ch[0];
											}
											else {
												FullText += "";
											}
										}
									}
								}
								else {
									FullText += ":";
								}
							}
							else {
								if (ch[0] != 0) {
									FullText += (char) ch[0];
								}
								else {
									FullText += "";
								}
							}
							break;

						// Dependent Vowel
		  				case 2:
							// If the last type-0 ID had more than one code, the vowel goes before
							// the final character, so "ab" plus v becomes "avb", and the count is
							// cleared.
							if (numberOfConsonantAdjacent > 1) {
								string substr = FullText.Substring(FullText.Length - 1);
								string str = FullText.Remove(FullText.Length - 1);
								if (ch[0] != 0) {
									FullText = str + ((char) ch[0]) + substr;
								}
								else {
									FullText = str + "" + substr;
								}
								numberOfConsonantAdjacent = 0;
								break;
							}
							// Otherwise the last character of FullText is mapped back to an ID.
							// When that ID is type 2 or 3, or the character is "L", the codes
							// 0x75, 0x55 and 0x59 are swapped for 0xFA, 0xDA and 0xDC. An unmapped
							// character gives a null ID and type -1, which falls to the default
							// branch.
							if (VIT > 0) {
								string substr = FullText.Substring(FullText.Length - 1);
								switch (GetIDType(GetIDFromCode(substr))) {

									case 2:
									case 3:
										if (ch[0] == 0x0075) {
											ch[0] = 0x00FA;
										}
										else {
											if (ch[0] == 0x0055) {
												ch[0] = 0x00DA;
											}
											else {
												if (ch[0] == 0x0059) {
													ch[0] = 0x00DC;
												}
											}
										}
										break;

									default:
										if (string.Compare(substr, "L") == 0) {
											if (ch[0] == 0x0075) {
												ch[0] = 0x00FA;
											}
											else {
												if (ch[0] == 0x0055) {
													ch[0] = 0x00DA;
												}
												else {
													if (ch[0] == 0x0059) {
														ch[0] = 0x00DC;
													}
												}
											}
										}
										break;
								}
							}
							if (ch[0] != 0) {
								FullText += (char) ch[0];
							}
							else {
								FullText += "";
							}
							break;
						// Any other type, including -1 for an unknown ID, appends its nonzero code
						// unchanged.
						default:
							if (ch[0] != 0) {
								FullText += (char) ch[0];
							}
							else {
								FullText += "";
							}
							break;
					}
				}
				numberOfCharacterInaLine++;
				// Once the current line's characters are used up, a newline separates it from the
				// next line. The last line gets no trailing newline because lineIndex stops at the
				// final entry.
				if (numberOfCharacterInaLine == lineData[lineIndex].GetNumberOfCharacter() && lineIndex < lineData.Length - 1) {
					FullText += "\n";
					numberOfCharacterInaLine = 0;
					lineIndex++;
				}
				VIT++;
				index++;
				PrevIndex++;
			}
			while (VIT < IDs.Length);
		}

		// Apply the elimination rule
		j = 0;
		// Merges adjacent pairs: both characters are mapped back to IDs, and a matching Elim rule
		// replaces the pair with one character. The length is re-read on every pass. For "abc"
		// with a rule for (a,b), the text becomes "Xc", j becomes 1, and the loop ends without
		// comparing X with c.
		if (0 < FullText.Length - 1) {
			do {
				string id1 = GetIDFromCode(FullText.Substring(j,1));
				string id2 = GetIDFromCode(FullText.Substring(j+1,1));
				string result = "";

				if (CheckEliminationStatus(id1,id2,ref result) == true) {
					// Rule results are hexadecimal code values, cast to a single character.
					short id = short.Parse(result,System.Globalization.NumberStyles.AllowHexSpecifier);
					// At the start the rest of the text begins at index 2. When the text was only
					// the pair, the rest is empty.
					if (j == 0) {
						string strmid;
						if (FullText.Length - 2 == 0) {
							strmid = "";
						}
						else {
							strmid = FullText.Substring(2);
						}
						FullText = "" + ((char) id) + "" + strmid;
					}
					else {
						// Keeps the first j characters. The tail after the pair is empty when the
						// pair ends the text.
						string midPart = FullText.Remove(j);
						string str = "";
						if (j == FullText.Length - 2) {
							str = "";
						}
						else {
							str = FullText.Substring(j + 2);
						}
						FullText = midPart + "" + ((char) id) + "" + str;
					}
				}
				j++;
			}
			while (j < FullText.Length - 1);
		}
	}

	// Elimination
	protected bool CheckEliminationStatus(string ID1, string ID2, ref string Result) {

		// Keys have the form "ID1|ID2" and are scanned linearly. The first match stores its value
		// and returns true, and Result is left untouched on false. A null ID never matches a
		// non-null key part.
		foreach(string strKey in prerequisite.Elim.Keys)
		{
			string[] id = strKey.Split('|');
			if ((string.Compare(ID1, id[0]) == 0) && (string.Compare(ID2, id[1]) == 0)) {
				Result = prerequisite.Elim[strKey].ToString();
				return true;
			}
		}

		return false;
	}

	/// <summary>
	/// Linear search of Code for an exact key. The value is one hexadecimal code or several joined
	/// by '|', and "NA" becomes 0. For example, "41|NA" gives {0x41, 0}. An unknown ID returns the
	/// one-element array holding 0.
	/// </summary>
	protected short[] GetASCII(string ID) {

		int i;
		string[] codes;
		string code;
		short[] result = new short[1];

		foreach(string key in prerequisite.Code.Keys)
		{
			if (string.Compare(ID, key) == 0) {

				code = prerequisite.Code[key].ToString();

				// Combination of several codes
				if (code.Contains("|")) {

					codes = code.Split('|');
					Array.Resize(ref result, codes.Length);
					for (i = 0; i < codes.Length; i++) {

						if (codes[i] != "NA") {
							result[i] = short.Parse(codes[i],System.Globalization.NumberStyles.AllowHexSpecifier);
						}
						else {
							result[i] = 0;
						}
					}
				}
				else {
					if (code != "NA") {
						result[0] = short.Parse(code,System.Globalization.NumberStyles.AllowHexSpecifier);
					}
					else {
						result[0] = 0;
					}
				}
				break;
			}

		}

		return result;
	}

	/// <summary>
	/// Each Verif entry maps one ID, or '|'-separated IDs, to "width|replacement|direction". With
	/// direction "R" the ID is replaced when its character is narrower than the width, otherwise
	/// when it is wider. For "12|X|R" and width 9, the ID becomes X.
	/// </summary>
	protected void Validate(ref string ID, int IDWidth) {

		IDictionaryEnumerator ParNonAligneEnum =  prerequisite.Verif.GetEnumerator();
		string key;
		bool bPostProcess = false;

		while (ParNonAligneEnum.MoveNext())
		{
			key = (string) ParNonAligneEnum.Key;
			bPostProcess = false;

			// A leading '*' marks an entry whose replacement is checked again: after a replacement
			// the enumerator is reset so the whole table is scanned from the start for the new ID.
			if (key.Contains("*")) {
				bPostProcess = true;
				key = key.Substring(1);
			}

			if (key.Contains("|")) {

				// Compare ID
				string[]  arKey = key.Split('|');
				string[] arVal;

				// The break below leaves only this for loop, so the while loop keeps scanning
				// later entries for a list key. For a single key the break ends the whole scan.
				for (int j = 0; j < arKey.Length; j++) {

					if (string.Compare(ID, arKey[j]) == 0) {

						arVal = ParNonAligneEnum.Value.ToString().Split('|');
						short croAvgWidth = short.Parse(arVal[0]);

						// Correct according to its width
						if (string.Compare(arVal[2],"R") == 0) {
							if (IDWidth < croAvgWidth) {
								ID = arVal[1];
							}
						}
						else {
							if (IDWidth > croAvgWidth) {
								ID = arVal[1];
							}
						}

						if (!bPostProcess || string.Compare(ID, arVal[1]) != 0) {
							break;
						}
						else {
							// more potential replacement exists?
							bPostProcess = false;
							ParNonAligneEnum.Reset();
						}
					}
				}
			}
			else {
				if (string.Compare(ID,key) == 0) {

					// Correct according to its width
					string[] arVal = ParNonAligneEnum.Value.ToString().Split('|');
					short croAvgWidth = short.Parse(arVal[0]);

					if (string.Compare(arVal[2], "R") == 0) {
						if (IDWidth < croAvgWidth) {
							ID = arVal[1];
						}
					}
					else {
						if (IDWidth > croAvgWidth) {
							ID = arVal[1];
						}
					}

					if (!bPostProcess || string.Compare(ID, arVal[1]) != 0) {
						break;
					}
					else {
						bPostProcess = false;
						ParNonAligneEnum.Reset();
					}
				}
			}
		}
	}

	/// <summary>
	/// Linear search of IdDescription for the ID's numeric type. An unknown or null ID returns -1,
	/// which every switch here treats as its default.
	/// </summary>
	protected int GetIDType(string ID) {

		foreach (string IDKey in prerequisite.IdDescription.Keys)
		{
			if (string.Compare(ID, IDKey) == 0) {
				return int.Parse(prerequisite.IdDescription[IDKey].ToString());
			}
		}

		return -1;
	}

	/// <summary>
	/// Reverse lookup from one character to its ID. Only single-code, non-"NA" entries are
	/// considered, so multi-code IDs are never returned. If two keys share a code, whichever the
	/// table enumerates first wins, and null means no key matched.
	/// </summary>
	protected string GetIDFromCode(string Ch) {

		foreach(string Key in prerequisite.Code.Keys)
		{
			string code = prerequisite.Code[Key].ToString();

			if ((code.Contains("|") == false) && (string.Compare(code, "NA", true) != 0)) {
				short result = short.Parse(code, System.Globalization.NumberStyles.AllowHexSpecifier);
				if (string.Compare(Ch, ""+((char) result)) == 0) {
					return Key;
				}
			}
		}

		return null;
	}

	/// <summary>
	/// Works line by line on the slice of IDs that belongs to each line. Type-1 and type-2 IDs
	/// trade places with a neighbour when their vertical overlap with the character below exceeds
	/// the overlap above. Each swap moves the IDs and the character boxes together, and the slice
	/// is then written back in place.
	/// </summary>
	protected void SortByLimonOrder(ref string[] IDs) {

		Line LineData;
		int k;
		int l;
		string[] tempID;
		int nColumn = 0;
		int nLine = 0;
		int ImmediateUpper;
		int ImmediateLower;
		int lowerOverlap;
		int count = 0;
		Box croTemp;

		for (int i = 0; i < numberOfLines; i++) {

			LineData = lineData[i];

			// Resize to fit to the width
			int excess = LineData.GetNumberOfCharacter() + (nColumn - IDs.Length);
			int numberOfColumn;
			// The slice is clipped to the IDs left. With 10 IDs, 8 already taken and a line of 5
			// characters, excess is 3 and only 2 are taken.
			if (excess < 0) {
				numberOfColumn = LineData.GetNumberOfCharacter();
			}
			else {
				numberOfColumn = LineData.GetNumberOfCharacter() - excess;
			}

			tempID = new string[numberOfColumn];
			for (k = 0; k < numberOfColumn; k++) {
				tempID[k] = IDs[nColumn];
				nColumn++;
			}

			for (k = 0; k < tempID.Length; k++) {

				ImmediateUpper = -1;
				ImmediateLower = 0;
				lowerOverlap = -1;
				switch (GetIDType(tempID[k])) {

					// CRO
					case 1:
						// These two IDs are renamed when their vertical span overlaps either
						// neighbour's, using strict bounds. For a span of 10..20 and a neighbour
						// of 15..30, row 16 overlaps.
						if ((string.Compare(tempID[k],"h019") == 0) || (string.Compare(tempID[k], "h009") == 0)) {

							LineData = lineData[i];

							int y1 = LineData.GetCharacterData(k).GetY1();
							int y2 = LineData.GetCharacterData(k).GetY2();
							int neighbour = k - 1;
							// The first character has no left neighbour. The 0..0 range cannot
							// satisfy 0 < j < 0, so it never overlaps.
							int neighbourY1 = (neighbour >= 0) ? LineData.GetCharacterData(neighbour).GetY1() : 0;
							int neighbourY2 = (neighbour >= 0) ? LineData.GetCharacterData(neighbour).GetY2() : 0;
							bool overlaps = false;

							for (int j = y1; (j < y2) && !overlaps; j++) {
								if ((neighbourY1 < j) && (j < neighbourY2)) {
									overlaps = true;
								}
							}

							if ((k < numberOfColumn - 1) && !overlaps) {
								neighbour = k + 1;
								neighbourY1 = LineData.GetCharacterData(neighbour).GetY1();
								neighbourY2 = LineData.GetCharacterData(neighbour).GetY2();
								for (int j = y1; (j < y2) && !overlaps; j++) {
									if ((neighbourY1 < j) && (j < neighbourY2)) {
										overlaps = true;
									}
								}
							}

							if (overlaps) {
								if (string.Compare(tempID[k], "h019") == 0) {
									tempID[k] = "e001";
								}
								else {
									tempID[k] = "e002";
								}
							}
						}

						// Check the immediate upper character
						l = k - 1;
						while (l >= 0 && GetIDType(GetIDFromCode(""+((char)GetASCII(tempID[l])[0]))) != 0) {
							l--;
						}
						if (l >= 0) {

							LineData = lineData[i];

							if (LineData.GetCharacterData(k).GetY1() < LineData.GetCharacterData(l).GetY2()) {
								ImmediateUpper = GetNumberOfOverlappingPixels(LineData.GetCharacterData(k),LineData.GetCharacterData(l));
							}
							else {
								ImmediateUpper = -1;
							}
						}

						// Check the immediate lower character
						if (k < tempID.Length-1) {
							int j = k+1;
							if (GetIDType(tempID[j]) == 2) {

								LineData = lineData[i];

								// An overlapping dependent vowel keeps its place
								if (LineData.GetCharacterData(k).GetY2() > LineData.GetCharacterData(j).GetY1()) {
									continue;
								}
							}
							else {
								while (j < tempID.Length && GetIDType(tempID[j]) != 0 && GetIDType(tempID[j]) != 3) {
									j++;
								}
								if (j < tempID.Length) {
									LineData = lineData[i];
									if (LineData.GetCharacterData(k).GetY2() > LineData.GetCharacterData(j).GetY1()) {
										lowerOverlap = GetNumberOfOverlappingPixels(LineData.GetCharacterData(k),LineData.GetCharacterData(j));
										ImmediateLower = j;
									}
									else {
										lowerOverlap = -1;
									}
								}
							}
						}

						// A value of -1 means no overlap on that side. The swap happens only when
						// the lower overlap is larger: 4 rows above and 6 below swap, 6 and 6 do
						// not.
						if ((ImmediateUpper != -1) || (lowerOverlap != -1)) {
							if (lowerOverlap > ImmediateUpper) {
								string tempStr = tempID[k];
								tempID[k] = tempID[ImmediateLower];
								tempID[ImmediateLower] = tempStr;
								// A copy of box k is taken before slot k is overwritten, then
								// stored at ImmediateLower and disposed.
								croTemp = new Box(lineData[i].GetCharacterData(k));
								LineData = lineData[i];
								LineData.SetCharacterData(LineData.GetCharacterData(ImmediateLower),k);
								lineData[i].SetCharacterData(croTemp,ImmediateLower);
								croTemp.Dispose();
								// Resumes after the swapped pair. The loop's own k++ moves one
								// further, so the ID at ImmediateLower+1 is not examined.
								k = ImmediateLower + 1;
							}
						}
						
						break;

					// Dependent vowel
					case 2:
						// Check the immediate upper character
						l = k - 1;
						// This search stops at index 1, so the line's first ID is never taken as
						// the upper neighbour for a dependent vowel.
						while (l > 0 && GetIDType(tempID[l]) != 0) {
							l--;
						}
						if (l > 0) {

							LineData = lineData[i];

							if (LineData.GetCharacterData(k).GetY1() < LineData.GetCharacterData(l).GetY2()) {
								ImmediateUpper = GetNumberOfOverlappingPixels(LineData.GetCharacterData(k),LineData.GetCharacterData(l));
							}
							else {
								ImmediateUpper = -1;
							}
						}

						// Check the immediate lower character
						int next = k + 1;
						if (next < tempID.Length) {

							LineData = lineData[i];

							if (LineData.GetCharacterData(k).GetY2() > LineData.GetCharacterData(next).GetY1()) {
								lowerOverlap = GetNumberOfOverlappingPixels(LineData.GetCharacterData(k),LineData.GetCharacterData(next));
								ImmediateLower = next;
							}
							else {
								lowerOverlap = -1;
							}
						}

						if ((ImmediateUpper != -1) || (lowerOverlap != -1)) {
							if (lowerOverlap > ImmediateUpper) {
								string tempStr = tempID[k];
								tempID[k] = tempID[ImmediateLower];
								tempID[ImmediateLower] = tempStr;
								croTemp = new Box(lineData[i].GetCharacterData(k));
								LineData = lineData[i];
								LineData.SetCharacterData(LineData.GetCharacterData(ImmediateLower),k);
								lineData[i].SetCharacterData(croTemp,ImmediateLower);
								croTemp.Dispose();
								k = ImmediateLower + 1;
							}
						}
						break;
				}
			}

			// Write the result to the string
			for (k = 0; k < numberOfColumn; k++) {
				IDs[count] = tempID[k];
				count++;
			}

			nLine++;

			float progress;
			// Offsets progress by one percent of the lines. With 250 lines the offset is 2, so the
			// last line gives 248/248, which is 100. With under 100 lines the offset is 0, and 4
			// lines report 25, 50, 75 and 100.
			progress = ((float) (nLine - numberOfLines/100)) / ((float) (numberOfLines - numberOfLines/100));

			ProgressWorker.ReportProgress((int) (progress * 100d));

			if (numberOfColumn == IDs.Length) {
				break;
			}
		}
	}

	/// <summary>
	/// Counts the rows shared by the half-open spans [Y1,Y2) of the two boxes by comparing every
	/// pair of row numbers. Spans 10..20 and 15..25 share rows 15-19, giving 5. The result is
	/// symmetric, so argument order does not matter.
	/// </summary>
	protected int GetNumberOfOverlappingPixels(Box LargerShape, Box SmallerShape) {

		int counter = 0;
		int largerHeight = LargerShape.GetY2() - LargerShape.GetY1();

		unsafe {
			int* largeInt;
			int i;
			int j;
			int* smallInt;
			// Collect y location of larger and smaller shape
			largeInt = (int*) Marshal.AllocHGlobal(largerHeight * 4).ToPointer();

			int smallerHeight = SmallerShape.GetY2() - SmallerShape.GetY1();
			smallInt = (int*) Marshal.AllocHGlobal(smallerHeight * 4).ToPointer();

			for (i = 0; i < (LargerShape.GetY2() - LargerShape.GetY1()); i++) {
				largeInt[i] = LargerShape.GetY1() + i;
			}

			for (i = 0; i < (SmallerShape.GetY2() - SmallerShape.GetY1()); i++) {
				smallInt[i] = SmallerShape.GetY1() + i;
			}

			// Determine the overlapping pixels
			i = 0;
			if (0 < smallerHeight) {
			// If y location of smaller shape is equal to a y location of larger shape, increment the counter
				do {
					j = 0;
					if (0 < largerHeight) {
						int y = smallInt[i];
						do {
							if (y == largeInt[j]) {
								counter++;
							}
							j++;
						}
						while (j < largerHeight);
					}
					i++;
				}
				while (i < smallerHeight);
			}
			Marshal.FreeHGlobal((IntPtr) largeInt);
			Marshal.FreeHGlobal((IntPtr) smallInt);
		}
		return counter;
	}

	/// <summary>
	/// Starts from (row, col), walks up and down column col through the region, then repeatedly
	/// widens left, right, top and bottom until the rows and columns just outside the box contain
	/// no cell of region_number. The scans step outward without bounds checks, so the region needs
	/// non-region cells around it inside Labels.
	/// </summary>
	protected Box GetRegion(int row, int col, int region_number)
	{
		int line_stret;
		int col_start;
		int col_end;
		int line_end;
		int col_temp;
		int row_temp;
		int row_intn;
		int col_intn;
		int nRegoin;
		int row_intn_below;
		int col_intn_right;
		Box Region = new Box();

		line_stret = row - 1;
		if (Labels[line_stret,col] == region_number) {
			do {
				line_stret--;
			}
			while (Labels[line_stret,col] == region_number);
		}

		line_end = row + 1;
		if (Labels[line_end,col] == region_number)
		{
			do {
				line_end++;
			}
			while (Labels[line_end,col] == region_number);
		}

		col_start = col;
		col_end = col;
		do {

			// 01) Find the left most column which has at least one pixel of
			//		the region. column = col_start
			col_temp = col_start - 1;
			while (true) {
				nRegoin = 0;
				row_temp = line_stret;

				// The range guard sits before the do-while, which would otherwise test one row
				// even if the range were empty.
				if (line_stret > line_end) {
					break;
				}
				do {

					// If the current location is in the active region,
					// increment the counter
					if (Labels[row_temp,col_temp] == region_number) {
						nRegoin++;
					}
					row_temp++;
				}
				while (row_temp <= line_end);

				// No location of the column is in the
				// active region, break
				if (nRegoin <= 0) {
					break;
				}

				// Decrement the column index
				col_temp--;
			}
			col_start = col_temp;

			// 02) Find the right most column which has at least one pixel of the region
			//		column = col_end
			col_temp = col_end + 1;
			while (true) {
				nRegoin = 0;
				row_temp = line_stret;

				if (line_stret > line_end) {
					break;
				}
				do {

					// If the current location is in the active region,
					// increment the counter
					if (Labels[row_temp,col_temp] == region_number) {
						nRegoin++;
					}
					row_temp++;
				}
				while (row_temp <= line_end);

				// No location of the column is in the
				// active region, break
				if (nRegoin <= 0) {
					break;
				}

				// Increment the column index
				col_temp++;
			}
			col_end = col_temp;

			// 03) Find the highest row which has at least one pixel of the region
			//		line_stret
			row_temp = line_stret - 1;
			while (true)
			{
				nRegoin = 0;
				col_temp = col_start;

				if (col_start > col_end) {
					break;
				}

				do {

					// If the current location is in the active region,
					// increment the counter
					if (Labels[row_temp,col_temp] == region_number) {
						nRegoin++;
					}
					col_temp++;
				}
				while (col_temp <= col_end);

				// No location of the row is in the
				// active region, break
				if (nRegoin <= 0) {
					break;
				}

				// Decrement the row index
				row_temp--;
			}
			line_stret = row_temp;

			// 04) Find the lowest row which has at least one pixel of the region
			//		line_end
			row_temp = line_end + 1;
			// RowIntensity and ColIntensity count region cells on one border line, and the outer
			// loop repeats while any of the four borders still has some.
			if (RowIntensity(col_start,col_end,row_temp,region_number) > 0) {
				do {
					row_temp++;
				}
				while (RowIntensity(col_start,col_end,row_temp,region_number) > 0);
			}
			line_end = row_temp;

			row_intn = RowIntensity(col_start,col_end,line_stret-1,region_number);
			row_intn_below = RowIntensity(col_start,col_end,line_end+1,region_number);
			col_intn = ColIntensity(line_stret,line_end,col_start-1,region_number);
			col_intn_right = ColIntensity(line_stret,line_end,col_end+1,region_number);
		}
		while ((row_intn != 0) || (row_intn_below != 0) || (col_intn != 0) || (col_intn_right != 0));
		// A box that ends with all four bounds at 0 yields null instead of a Box.
		if ((line_stret == 0) && (line_end == 0) && (col_start == 0) && (col_end == 0)) {
			return null;
		}

		Region.SetData(Labels, region_number, line_stret, line_end, col_start, col_end);
		return Region;
	}

	/// <summary>
	/// Blanks every pixel outside the four margins. With Width 100, LeftMargin 5 and RightMargin
	/// 95, columns 0-4 and 95-99 are cleared. It must follow IdentifyTextMargin, because with the
	/// zero margins set by the constructors the bottom loop starts at row 0 and clears every row.
	/// </summary>
	protected void RemoveNoiseFromMargin() {
		int i;
		int j;

		i = 0;
		if (0 < TopMargin) {
			do {
				j = 0;
				if (0 < Width) {
					do {
						Data.Reset(i, j);
						j++;
					}
					while (j < Width);
				}
				i++;
			}
			while (i < TopMargin);
		}

		i = BottomMargin;
		if (i < Height) {
			do {
				j = 0;
				if (0 < Width) {
					do {
						Data.Reset(i, j);
						j++;
					}
					while (j < Width);
				}
				i++;
			}
			while (i < Height);
		}
		j = 0;
		if (0 < LeftMargin) {
			do {
				i = 0;
				if (0 < Height) {
					do {
						Data.Reset(i, j);
						i++;
					}
					while (i < Height);
				}
				j++;
			}
			while (j < LeftMargin);
		}

		j = RightMargin;
		if (j < Width) {
			do {
				i = 0;
				if (0 < Height) {
					do {
						Data.Reset(i, j);
						i++;
					}
					while (i < Height);
				}
				j++;
			}
			while (j < Width);
		}
	}

	/// <summary>
	/// Sets the starting state and reads the image at once, writing the reader's result through
	/// status. This overload is the only one that sets statusLabel.
	/// </summary>
	public unsafe Page(string filename, int FrameSizeX, int FrameSizeY, Prerequisite pre, ToolStripStatusLabel statusLabel, int* status)
	{
		numberOfLines = 0;

		FileName = (sbyte*) Marshal.StringToHGlobalAnsi(filename).ToPointer();

		this.prerequisite = pre;

		Data = new Box();

		NoiseIsSmoothed = false;

		LeftMargin = 0;
		RightMargin = 0;
		TopMargin = 0;
		BottomMargin = 0;

		this.FrameSizeX = FrameSizeX;
		this.FrameSizeY = FrameSizeY;

		this.statusLabel = statusLabel;
		this.Stop = "False";

		// Replaces the static mutex shared by all pages.
		Page.mutex = new Mutex();
		lineData = new Line[0];
		*status = this.ReadMonochromeBMP();
	}

	/// <summary>
	/// Same as the other constructor, but statusLabel stays null.
	/// </summary>
	public unsafe Page(string filename, int FrameSizeX, int FrameSizeY, Prerequisite pre, int* status)
	{
		numberOfLines = 0;

		FileName = (sbyte*) Marshal.StringToHGlobalAnsi(filename).ToPointer();

		prerequisite = pre;

		Data = new Box();

		NoiseIsSmoothed = false;

		LeftMargin = 0;
		RightMargin = 0;
		TopMargin = 0;
		BottomMargin = 0;

		this.FrameSizeX = FrameSizeX;
		this.FrameSizeY = FrameSizeY;

		Stop = "False";
		Page.mutex = new Mutex();
		lineData = new Line[0];
		*status = this.ReadMonochromeBMP();
	}

	public bool ContainNoise() {
		return !NoiseIsSmoothed;
	}

	public int getNumberOfLines()
	{
		return numberOfLines;
	}

	/// <summary>
	/// Returns -1 and changes nothing unless NoiseIsSmoothed is true. Otherwise it rebuilds both
	/// profiles and scans inward from each edge for the first column with more than 10 set pixels,
	/// or row with more than 6. It then backs off over the inked run leading into it, counting the
	/// stopping entry as well.
	/// </summary>
	public unsafe int IdentifyTextMargin() {

		int ret = 1;

		if (!NoiseIsSmoothed) {
			ret = -1;
		}
		else {

			// Intensity profiles of an earlier call are freed first
			Marshal.FreeHGlobal((IntPtr) WidthIntensity);
			Marshal.FreeHGlobal((IntPtr) HeightIntensity);
			WidthIntensity = (int*) 0;
			HeightIntensity = (int*) 0;

			// Calculate the height and width intensity profile of the image
			CalculateWidthIntensity();
			CalculateHeightIntensity();

			int rowPixels;
			// Scan through the image beginning from the left
			int i = 0;
			int run = 0;
			if (0 < Width) {
				int* column = WidthIntensity;
				do {
					int pixels = *column;
					if (pixels == 0) {
						run = 0;
					}
					else {
						run = run + 1;
					}
					// A left-side trace: counts 0,0,3,5,12 stop at i=4 with a run of 3, giving
					// LeftMargin 1. If no column passes, i ends at Width.
					if (pixels > 10) {
						break;
					}
					i++;
					column++;
				}
				while (i < Width);
			}
			LeftMargin = i - run;

			// Scan through the image beginning from the right
			run = 0;
			i = Width - 1;
			// The right scan stops at index 1, so column 0 is never examined from this side.
			if (i > 0) {
				int* column = WidthIntensity + i;
				do {
					int pixels = *column;
					if (pixels == 0) {
						run = 0;
					}
					else {
						run = run + 1;
					}
					if (pixels > 10) {
						break;
					}
					i--;
					column--;
				}
				while (i > 0);
			}
			// A right-side trace: with Width 10, column 9 holding 0, column 8 holding 4 and column
			// 7 holding 11, the scan stops at i=7 with a run of 2, giving RightMargin 9.
			RightMargin = run + i;

			// Scan through the image beginning from the top
			run = 0;
			i = 0;
			if (0 < Height) {
				int* row = HeightIntensity;
				do {
					int pixels = *row;
					if (pixels == 0) {
						run = 0;
					}
					else {
						run = run + 1;
					}
					if (pixels > 6) {
						break;
					}
					i++;
					row++;
				}
				while (i < Height);
			}
			TopMargin = i - run;

			// Scan through the image beginning from the bottom
			run = 0;
			for (i = Height - 1; i > 0; i--)
			{
				rowPixels = HeightIntensity[i];
				if (rowPixels == 0) {
					run = 0;
				}
				else {
					run = run + 1;
				}
				if (rowPixels > 6) {
					break;
				}
			}
			// The extra 1 places BottomMargin just past the run. Like the right scan, row 0 is
			// never reached from this side.
			BottomMargin = i + run + 1;
		}

		return ret;
	}

	// Calculate y-intensity profile (intensity of number of pixels on each row of image)
	public unsafe void CalculateHeightIntensity()
	{
		int i;
		int j;
		uint nBytesToAlloc;
		// Four bytes per row, so 300 rows request 1200. Any earlier buffer must be freed first,
		// because this overwrites the pointer.
		if ((uint) Height <= 0x3FFFFFFF) {
			nBytesToAlloc = (uint) (Height << 2);
		}
		else {
			nBytesToAlloc = uint.MaxValue;
		}
		HeightIntensity = (int*) Marshal.AllocHGlobal((int)nBytesToAlloc).ToPointer();
		for (i = 0; i < Height; i++) {
			HeightIntensity[i] = 0;
			// Counts set pixels across row i. GetPixel takes (row, column).
			for (j = 0; j < Width; j++) {
				if (Data.GetPixel(i,j) == true) {
					HeightIntensity[i] += 1;
				}
			}
		}
	}

	// Calculate x-intensity profile (intensity of number of pixels on each column of image)
	public unsafe void CalculateWidthIntensity()
	{
		int i;
		int j;
		uint nBytesToAlloc;
		// Four bytes per column. As with the row profile, callers free any earlier buffer before
		// calling.
		if ((uint) Width <= 0x3FFFFFFF) {
			nBytesToAlloc = (uint) (Width << 2);
		}
		else {
			nBytesToAlloc = uint.MaxValue;
		}
		WidthIntensity = (int*) Marshal.AllocHGlobal((int)nBytesToAlloc).ToPointer();
		for(i = 0; i < Width; i++)
		{
			WidthIntensity[i] = 0;
			for(j = 0; j < Height; j++)
			{
				if(Data.GetPixel(j,i) == true)
				{
					WidthIntensity[i] += 1;
				}
			}
		}
	}

	/// <summary>
	/// The pointer stays owned by Page, and the next recompute or Dispose frees it, so callers must
	/// not keep it past those.
	/// </summary>
	public unsafe int * GetHeightIntensity()
	{
		return HeightIntensity;
	}

	public unsafe int* GetWidthIntensity()
	{
		return WidthIntensity;
	}

	/// <summary>
	/// Counts cells of region_number in one row across columns y1 to y2 inclusive. With y1=3 and
	/// y2=5, three cells are checked.
	/// </summary>
	public int RowIntensity(int y1, int y2, int row,int region_number)
	{
		int Tcount = 0;

		for(int i = y1; i <= y2; i++)		
		{
			if (Labels[row,i] == region_number)
			{
				Tcount = Tcount + 1;
			}
		}
		return Tcount;

	}

	/// <summary>
	/// Counts cells of region_number in one column across rows x1 to x2 inclusive.
	/// </summary>
	public int ColIntensity(int x1,int x2,int col,int region_number)
	{
		int Tcount = 0;

		for(int i = x1; i <= x2; i++)		
		{
			if (Labels[i,col] == region_number)
			{
				Tcount++;
			}
		}

		return Tcount;
	}

	/// <summary>
	/// Splits the page into horizontal bands of inked rows, each becoming a Line across the full
	/// width. Needs statusLabel, which only the constructor taking a label sets. Each call cuts the
	/// page afresh: the lines of an earlier call are disposed.
	/// </summary>
	public unsafe int Segment()
	{
		// Lines
		statusLabel.Text = "Segmenting, please wait...";
		for (int i = 0; i < lineData.Length; i++) {
			lineData[i].Dispose();
		}
		lineData = new Line[0];

		// Declaration section
		int line_start = 0;
		int low_bound = 0;
		int t_line_start;
		int temp_line_end;
		int newLine;
		int j = 0;

		// Vertical profiling
		if (HeightIntensity != null) {
			Marshal.FreeHGlobal((IntPtr) HeightIntensity);
			HeightIntensity = null;
		}
		CalculateHeightIntensity();

		int lastRow;
		if (0 < Height - 1) {
			do {
				// Skips blank rows to the next inked one. The loop ends when it reaches the last
				// row without finding ink.
				if (HeightIntensity[line_start] == 0) {
					while (line_start < Height - 1) {
						line_start++;
						if (HeightIntensity[line_start] != 0) {
							break;
						}
					}
				}
				lastRow = Height -1;
				if (line_start == lastRow) {
					break;
				}
				j = HeightIntensity[line_start];
				if (j > 0) {
					// The band starts one row above its first inked row.
					low_bound = line_start - 1;
				}
				if (j > 0) {
					while (line_start < lastRow) {
						line_start++;
						if (HeightIntensity[line_start] <= 0) {
							break;
						}
					}
				}
				temp_line_end = line_start;
				t_line_start = line_start;
				// Looks past the blank gap. A gap under 7 rows merges the next inked run into this
				// band. Rows 10-19 inked, 20-23 blank and 24-30 inked give low_bound 9 and an end
				// of 32.
				if (HeightIntensity[line_start] == 0) {
					while (t_line_start < lastRow) {
						t_line_start++;
						if (HeightIntensity[t_line_start] != 0) {
							break;
						}
					}
				}
				if (t_line_start - line_start < 7) {
					if (HeightIntensity[t_line_start] > 0) {
						while (t_line_start < lastRow) {
							t_line_start++;
							if (HeightIntensity[t_line_start] <= 0) {
								break;
							}
						}
					}
					line_start = t_line_start;
					temp_line_end = t_line_start;
				}
				// The band ends one row past its last inked row, clipped to the last row. A band
				// of 10-19 followed by a wide gap runs from 9 to 21.
				if (temp_line_end < lastRow) {
					temp_line_end++;
				}
				if (temp_line_end - low_bound > 0) {
					newLine = lineData.Length;
					Array.Resize(ref lineData, newLine + 1);
					lineData[newLine] = new Line(FrameSizeX,FrameSizeY);
					lineData[newLine].SetData(Data.GetData(), low_bound, temp_line_end, 0, Width);
				}
			}
			while (line_start < Height - 1);
		}


		if (lineData.Length <= 0) {
			numberOfLines = 0;
		}
		else {
			numberOfLines = lineData.Length;
		}
		return numberOfLines;
	}

	public int SegmentCharacter(int LineIndex)
	{
		int NumberOfCharacterInaLine = 0;

		// An index outside the segmented lines returns 0 characters instead of throwing.
		if (LineIndex >= 0 && LineIndex < lineData.Length) {
			NumberOfCharacterInaLine = lineData[LineIndex].Segment();
		}

		return NumberOfCharacterInaLine;
	}

	public Line getLineData(int index)
	{
		return lineData[index];
	}

	/// <summary>
	/// Packs the page into 1-bit rows padded to a 4-byte multiple and stored bottom-up, so image
	/// row 0 lands in the last stored row. With Width 20 a row takes 3 bytes, padded to 4. Page
	/// does not keep the buffer, so the caller releases it with Marshal.FreeHGlobal.
	/// </summary>
	public unsafe byte* ToBYTEArray() {

		int n_palets = Width / 8;
		if ((Width % 8) != 0) {
			n_palets = 1 + n_palets;
		}
		int m = (n_palets % 4);
		if (m != 0) {
			n_palets = 4 - m + n_palets;
		}

		byte* byteImg = (byte*) Marshal.AllocHGlobal(Height * n_palets).ToPointer();

		int i;
		int j;
		int k;
		byte l;

		int row = 0;
		for (i = Height-1; i >= 0; i--)
		{
			int index = 0;
			byte* pbyte = byteImg + i * n_palets;
			for (j = 0; j < n_palets; j++) {
				l = 0;
				k = 0;
				do {					
					// A set pixel becomes a 0 bit and a clear pixel a 1 bit. Shifting after the
					// first seven pixels leaves the leftmost pixel in the top bit.
					if (Data.GetPixel(row, index) == false) {
						l = (byte) (l | 0x1);
					}
					if (k < 7) {
						l = (byte) (l << 1);
					}
					k++;
					index++;
				}
				while (k < 8);

				pbyte[j] = l;
			}
			row++;
		}

		return byteImg;
	}

	/// <summary>
	/// Starts from labels[0], then takes any smaller nonzero value, or the first nonzero one when
	/// the current minimum is 0. {0,5,3} gives 3, {2,5,3} gives 2 and {7,0,3} gives 3. An empty
	/// array gives -1 and all zeros give 0.
	/// </summary>
	public int MinLabel(int[] labels)
	{
		int minLabel = -1;

		int len = labels.Length;

		if (len > 0)
		{
			minLabel = labels[0];
			int i;
			for (i = 1; i < len; i++)
			{
				int vals = labels[i];

				if (vals != 0)
				{
					if (minLabel == 0 || minLabel > vals)
					{
						minLabel = vals;
					}
				}
			}
		}
		return minLabel;
	}

	public string GetFullText() {
		return this.FullText;
	}

	/// <summary>
	/// Must be set before Mapping, which reports progress through this worker both directly and
	/// through SortByLimonOrder.
	/// </summary>
	public void SetProgressHandler(BackgroundWorker bw) {
		this.ProgressWorker = bw;
	}

	/// <summary>
	/// Holds the static mutex while setting Stop, so the write is serialized with any other code
	/// that holds the same mutex.
	/// </summary>
	public void SendStopSignal() {

		Page.mutex.WaitOne();
		this.Stop = "True";
		Page.mutex.ReleaseMutex();
	}

	public void CollectData() {
	}

	// Disposing data structure sections
	protected virtual unsafe void Dispose(bool disposing) {

		if (disposing) {

			Marshal.FreeHGlobal((IntPtr) FileName);

			Data.Dispose();
			for (int i = 0; i < lineData.Length; i++) {
				if (lineData[i] != null) {
					lineData[i].Dispose();
				}
			}
			lineData = null;

			if (Labels != null) {
				Labels = null;
			}

			// Both profile pointers are freed here, whether or not they were ever computed.
			Marshal.FreeHGlobal((IntPtr) WidthIntensity);
			Marshal.FreeHGlobal((IntPtr) HeightIntensity);

			IDisposable disposable = prerequisite.Code as IDisposable;
			if (disposable != null) {
				disposable.Dispose();
			}
			disposable = prerequisite.Elim as IDisposable;
			if (disposable != null) {
				disposable.Dispose();
			}
			disposable = prerequisite.IdDescription as IDisposable;
			if (disposable != null) {
				disposable.Dispose();
			}
			disposable = prerequisite.Verif as IDisposable;
			if (disposable != null) {
				disposable.Dispose();
			}

			disposable = prerequisite as IDisposable;
			if (disposable != null) {
				disposable.Dispose();
			}
		}
	}

	/// <summary>
	/// Runs the full release and suppresses finalization.
	/// </summary>
	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}
}
