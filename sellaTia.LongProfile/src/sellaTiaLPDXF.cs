/*
 * Builds an ASCII DXF drawing as text in a caller-owned StringBuilder and writes it to disk.
 * Callers run CreateDXFRecord (comment, HEADER and TABLES), then StartEntitySection, any number of
 * GetEntity_* calls, EndEntitySection, FinishDXFRecord and finally SaveDataIntoFile. The methods
 * only append, so call order is file order. Every group goes through GetSequenceOfCodes, which
 * writes the code line and formats the value line according to the code's range. Shared static
 * state is the version and layer list set by CreateDXFRecord, plus a lazily built RGB table used
 * to turn pen colours into colour indexes.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;


namespace sellaTia.LongProfile
{
	/// <summary>
	/// All members are static, so the version, layer list and colour table are shared by every
	/// export in the process, and a later CreateDXFRecord replaces the earlier values.
	/// </summary>
	internal static class sellaTiaLPDXF
	{
		// metrics
		private static int dxf_version = 0;
		/// <summary>
		/// Layer names for the LAYER table. It stays null until CreateDXFRecord assigns it, so
		/// FillTables_LAYER needs that call to have run first.
		/// </summary>
		private static List<string> table_list = null;
		/// <summary>
		/// The same name is written into the STYLE table and into each TEXT entity's code 7, which
		/// ties the two together; changing it here keeps both matched.
		/// </summary>
		private static string DXF_StyleStandardTextName = @"Standard";
		/// <summary>
		/// Font name written under code 3 of the only STYLE entry.
		/// </summary>
		private static string DXF_StandardTrueTypeFontName = @"Arial";
		/// <summary>
		/// Width factor shared by the STYLE entry and every TEXT entity (both under code 41). It is
		/// passed as text through ToString and reformatted by the double branch, so 0.6f is written
		/// as 0.6.
		/// </summary>
		private static float DXF_TextWidthHeightRatio = 0.6f;
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// CreateDXFRecord
		//  1) HEADER
		//  2) TABLES
		internal static void CreateDXFRecord(ref StringBuilder dxf_sb, PointF ext_min, PointF ext_max, List<string> new_table_list)
		{
			// Read only by the bounding-box GetEntity_ELLIPSE to choose between a native ELLIPSE
			// (1014 and above) and a circle or polyline approximation. With 1009 set here, the
			// approximation is used, which matches the AC1009 written in the header.
			dxf_version = 1009;
			
			// Kept for FillTables_LAYER, which runs inside this same call; a null list makes it
			// throw when it reads Count.
			table_list = new_table_list;
			
		 // Code 999 falls into a plain-string branch, so this text is written unchanged as the
		 // very first group of the file.
		 GetSequenceOfCodes(ref dxf_sb, 999, "DXF created by sellaTia.LongProfile");
			// HEADER must come before TABLES. Both are simply appended in call order, and nothing
			// here goes back to reorder the builder.
			FillHeaderSection(ref dxf_sb, ext_min, ext_max);
			FillTablesSection(ref dxf_sb);

		} // end void CreateDXFRecord
		
		// FinishDXFRecord
		internal static void FinishDXFRecord(ref StringBuilder dxf_sb)
		{
			// EOF ends the file; anything appended to the builder after this call would land after
			// the end marker.
			GetSequenceOfCodes(ref dxf_sb, 0, "EOF");
			
		} // end void FinishDXFRecord
		
		// StartEntitySection
		internal static void StartEntitySection(ref StringBuilder dxf_sb)
		{
			// Opens the ENTITIES section; every GetEntity_* call is meant to fall between this and
			// EndEntitySection.
			GetSequenceOfCodes(ref dxf_sb, 0, "SECTION");
			GetSequenceOfCodes(ref dxf_sb, 2, "ENTITIES");

		} // end StartEntitySection

		// EndEntitySection
		internal static void EndEntitySection(ref StringBuilder dxf_sb)
		{
			GetSequenceOfCodes(ref dxf_sb, 0, "ENDSEC");
	
		} // end EndEntitySection
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// SaveDataIntoFile
		internal static void SaveDataIntoFile(StringBuilder dxf_sb, string strFileName)
		{
			// StreamWriter(path) creates the file or overwrites an existing one and writes UTF-8.
			// The whole document is built in memory first and written in a single Write.
			StreamWriter DataOut = new StreamWriter(strFileName);
			DataOut.Write(dxf_sb.ToString());
			DataOut.Close();
			DataOut.Dispose();
		
		} // end SaveDataIntoFile
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetSequenceOfCodes
		private static void GetSequenceOfCodes(ref StringBuilder dxf_sb, int Code, string strValue)
		{
			// STRING
			dxf_sb.AppendLine(string.Format("{0,3}", Code));
			// The code is right-aligned in three columns (0 becomes "  0", 999 stays "999", 1071
			// takes four), and the value format is then chosen by code range. Codes outside every
			// listed range, such as 80 to 89 or 150 to 169, reach the last branch and are copied
			// as given.
			if(-1 < Code && Code<10)
			{
				// Codes 0 to 9 carry names and keywords such as SECTION, layer names, line types
				// and text, copied as given.
				dxf_sb.AppendLine(strValue);
			}
			// double
			else if(9 < Code && Code<60)
			{
				// The value arrives as text, goes through StringToNumber, is parsed with the
				// current culture and is re-rendered with one to three decimals: 420 becomes
				// "420.0", 0.12345 becomes "0.123" and 2π becomes "6.283". Formatting also uses
				// the current culture, so the result may contain a comma, which
				// CheckNumericDecimalSeparatorIsDot turns into a dot.
				dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(string.Format("{0:#0.0##}", double.Parse(sellaTiaLPMain.StringToNumber(strValue)))));
			}
			// short
			else if(59 < Code && Code<80)
			{
				// Codes 60 to 79 (colour 62, flags 66, 67 and 70 to 73) are right-aligned in six
				// columns, so "3" becomes "     3". short.Parse throws on non-numeric text or on
				// values outside the short range.
				dxf_sb.AppendLine(string.Format("{0,6}", short.Parse(strValue)) );
			}
			// int
			else if(89 < Code && Code<100)
			{
				// Codes 90 to 99 are parsed as int and right-aligned in nine columns.
				dxf_sb.AppendLine(string.Format("{0,9}", int.Parse(strValue)) );
			}
			// STRING
			else if(Code==100 || Code ==102)
			{
				// Subclass markers such as AcDbEllipse under 100, and 102 groups, are copied as
				// text.
				dxf_sb.AppendLine(strValue);
			}
			// STRING - Spline Control Point
			else if(Code==105)
			{
				dxf_sb.AppendLine(strValue);
			}
			// double
			else if(109<Code && Code<150)
			{
				// Codes 110 to 149 use the same decimal formatting and comma replacement as codes
				// 10 to 59.
				dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(string.Format("{0:#0.0##}", double.Parse(sellaTiaLPMain.StringToNumber(strValue)))));
			}
			// short
			else if(169<Code && Code<180)
			{
				// Codes 170 to 179 use the six-column short layout.
				dxf_sb.AppendLine(string.Format("{0,6}", short.Parse(strValue)) );
			}
			// double
			else if(209<Code && Code<240)
			{
				// Codes 210 to 239 use the decimal formatting.
				dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(string.Format("{0:#0.0##}", double.Parse(sellaTiaLPMain.StringToNumber(strValue)))));
			}
			// short
			else if(269<Code && Code<290)
			{
				// Codes 270 to 289 use the six-column short layout.
				dxf_sb.AppendLine(string.Format("{0,6}", short.Parse(strValue)) );
			}
			// STRING - TEXT VALUE
			else if(289<Code && Code<300)
			{
				// Codes 290 to 299 are copied as text, with no numeric check.
				dxf_sb.AppendLine(strValue);
			}
			// STRING
			else if(299<Code && Code<310)
			{
				dxf_sb.AppendLine(strValue);
			}
			// STRING
			else if(309<Code && Code<370)
			{
				dxf_sb.AppendLine(strValue);
			}
			// short
			else if(369<Code && Code<390)
			{
				// Codes 370 to 389 use the six-column short layout.
				dxf_sb.AppendLine(string.Format("{0,6}", short.Parse(strValue)) );
			}
			// STRING
			else if(389<Code && Code<400)
			{
				dxf_sb.AppendLine(strValue);
			}
			// short
			else if(399<Code && Code<410)
			{
				// Codes 400 to 409 use the six-column short layout.
				dxf_sb.AppendLine(string.Format("{0,6}", short.Parse(strValue)) );
			}
			// STRING
			else if(409<Code && Code<420)
			{
				dxf_sb.AppendLine(strValue);
			}
			// STRING
			else if(Code==999)
			{
				// Comment groups, such as the one CreateDXFRecord writes first.
				dxf_sb.AppendLine(strValue);
			}
			// STRING
			else if(999<Code && Code<1010)
			{
				dxf_sb.AppendLine(strValue);
			}
			// double
			else if(1009<Code && Code<1060)
			{
				// Codes 1010 to 1059 use the decimal formatting.
				dxf_sb.AppendLine(CheckNumericDecimalSeparatorIsDot(string.Format("{0:#0.0##}", double.Parse(sellaTiaLPMain.StringToNumber(strValue)))));
			}
			// short
			else if(1059<Code && Code<1071)
			{
				// Codes 1060 to 1070 use the short layout; 1071 alone takes the nine-column int
				// layout in the next branch.
				dxf_sb.AppendLine(string.Format("{0,6}", short.Parse(strValue)) );
			}
			// int
			else if(Code==1071)
			{
				dxf_sb.AppendLine(string.Format("{0,9}", int.Parse(strValue)));
			}
			else
			{
				// Any other code, including a negative one, is written as given, so an unexpected
				// code never throws here but also receives no formatting.
				dxf_sb.AppendLine(strValue);
			}
			
		} // end GetSequenceOfCodes
		
		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		private static string CheckNumericDecimalSeparatorIsDot(string numVal)
		{
			// para los computadores con formato de numero colombiano
			if (numVal.Contains(@","))
			{
				// The "#0.0##" pattern has no group separator, so the only comma that can appear
				// is the decimal one; "12,5" becomes "12.5".
				numVal = numVal.Replace(@",", @".");
			}

			return numVal;
			
		} // end CheckNumericDecimalSeparatorIsDot

		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// EncodeNonAsciiCharacters
		private static string EncodeNonAsciiCharacters( string unicode_text ) {
		 // Characters above 127 become a \U+ escape with four lowercase hex digits (é, 233, gives
		 // \U+00e9), while ASCII characters pass through. Each UTF-16 unit is handled on its own,
		 // so a surrogate pair produces two escapes.
		 StringBuilder retval = new StringBuilder();
			try{
				int decValue = 0;
				foreach (char c in unicode_text) {
					decValue = Convert.ToInt32(c);
					if ( decValue > 127 ) {
						retval.Append(string.Format(@"\U+{0:x4}", decValue));
					} else {
						retval.Append( c );
					}
				}
			} catch (Exception ex) {
				// A null input throws inside foreach, is logged here and yields an empty string;
				// any other failure returns whatever was built before it.
				sellaTiaLPMain.GlobalWriteError("sellaTiaLPDXF:EncodeNonAsciiCharacters", ex, "");
			}
			return retval.ToString();
			
		} // end EncodeNonAsciiCharacters

		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// Get2DPoint
		private static void Get2DPoint(ref StringBuilder dxf_sb, PointF p, int intShift = 0)
		{
			// intShift to fill with a difference of grouped codes
			if(intShift!=0)
			{
				// A non-zero shift moves both codes together; shift 1 gives 11 and 21.
				GetSequenceOfCodes(ref dxf_sb, 10+intShift, p.X.ToString());
				GetSequenceOfCodes(ref dxf_sb, 20+intShift, p.Y.ToString());
			}
			// normal case (start point)
			else
			{
				// Shift 0 writes the primary point under codes 10 and 20.
				GetSequenceOfCodes(ref dxf_sb, 10, p.X.ToString());
				GetSequenceOfCodes(ref dxf_sb, 20, p.Y.ToString());
			}

		} // end void Get2DPoint
		
		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// Get3DPoint
		private static void Get3DPoint(ref StringBuilder dxf_sb, PointF p, int intShift = 0)
		{
			// intShift to fill with a difference of grouped codes
			if(intShift!=0)
			{
				// Same as the 2D form plus a Z of "0", which the double branch writes as 0.0, so
				// PointF callers always produce flat coordinates. Shift 1 gives 11, 21 and 31, the
				// second point of a LINE, TEXT or ELLIPSE.
				GetSequenceOfCodes(ref dxf_sb, 10+intShift, p.X.ToString());
				GetSequenceOfCodes(ref dxf_sb, 20+intShift, p.Y.ToString());
				GetSequenceOfCodes(ref dxf_sb, 30+intShift, "0");
			}
			// normal case (start point)
			else
			{
				GetSequenceOfCodes(ref dxf_sb, 10, p.X.ToString());
				GetSequenceOfCodes(ref dxf_sb, 20, p.Y.ToString());
				GetSequenceOfCodes(ref dxf_sb, 30, "0");
			}

		} // end void Get3DPoint
		
		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// Get3DPoint
		private static void Get3DPoint(ref StringBuilder dxf_sb, cPoint3D p, int intShift = 0)
		{
			// intShift to fill with a difference of grouped codes
			if(intShift!=0)
			{
				// This overload reads the x, y and z fields instead of forcing Z to zero; the
				// header and the BLOCK base points use it with 0, 0, 0.
				GetSequenceOfCodes(ref dxf_sb, 10+intShift, p.x.ToString());
				GetSequenceOfCodes(ref dxf_sb, 20+intShift, p.y.ToString());
				GetSequenceOfCodes(ref dxf_sb, 30+intShift, p.z.ToString());
			}
			// normal case (start point)
			else
			{
				GetSequenceOfCodes(ref dxf_sb, 10, p.x.ToString());
				GetSequenceOfCodes(ref dxf_sb, 20, p.y.ToString());
				GetSequenceOfCodes(ref dxf_sb, 30, p.z.ToString());
			}

		} // end void Get3DPoint
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetPenStyleCharacteristics
		internal static void GetPenStyleCharacteristics(Pen style_pen, ref string line_type, ref float thickness, ref int color_index)
		{
			// line_type
			if(style_pen != null)
			{
				// Maps the pen's dash style onto one of the three LTYPE names that
				// FillTables_LTYPE defines, so any name returned here must also exist there.
				// DashDotDot reuses DASH_DOT, Dot reuses DASH, and other styles such as Custom
				// fall to CONTINUOUS. The width is divided by ten, so a 2-pixel pen gives 0.2, and
				// the colour goes through GetACIFromColor.
				switch(style_pen.DashStyle)
				{
					case System.Drawing.Drawing2D.DashStyle.Solid:
						line_type = "CONTINUOUS";
						break;
					case System.Drawing.Drawing2D.DashStyle.Dash:
						line_type = "DASH";
						break;
					case System.Drawing.Drawing2D.DashStyle.DashDot:
						line_type = "DASH_DOT";
						break;
					case System.Drawing.Drawing2D.DashStyle.DashDotDot:
						line_type = "DASH_DOT";
						break;
					case System.Drawing.Drawing2D.DashStyle.Dot:
						line_type = "DASH";
						break;
					default:
						line_type = "CONTINUOUS";
						break;
				}
				
				// thickness
				thickness = style_pen.Width/10.0f;
				
				// color_index
				color_index = GetACIFromColor(style_pen.Color);
			}
			// otherwise -- draw by layer and standard value
			else
			{
				// A null pen gives CONTINUOUS, 0.09 and 256: the same line type and colour that
				// GetEntity_CommonGroupCodes writes when bDrawAsDefault is set.
				line_type = "CONTINUOUS";
				thickness = 0.09f;
				// 256 is the DXF ByLayer colour, so the layer's colour (7 in FillLAYER) applies.
				color_index = 256;
			}

		} // end GetPenStyleCharacteristics
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// FillHeaderSection
		//  1) FillHeader
		private static void FillHeaderSection(ref StringBuilder dxf_sb, PointF ext_min, PointF ext_max)
		{
			// Each header variable is a code 9 name followed by its value or point groups, all
			// enclosed between SECTION/HEADER and ENDSEC.
			GetSequenceOfCodes(ref dxf_sb, 0, "SECTION");
			GetSequenceOfCodes(ref dxf_sb, 2, "HEADER");
			
			// AUTOCAD VERSION
			// exist various versions of file format: "AC1006" = r10 file, "AC1009" = r12/13/14, 
			// "AC1012" = r13, "AC1014" = r14, "AC1015" = 2000, "AC1018" = 2004, "AC1021" = 2007, "AC1024" = 2010 and "AC1027" = 2013.
			GetSequenceOfCodes(ref dxf_sb, 9, "$ACADVER");
			// Fixed at AC1009 regardless of the caller, in step with the 1009 that CreateDXFRecord
			// stores in dxf_version.
			GetSequenceOfCodes(ref dxf_sb, 1, "AC1009");
	
			// INSERTION BASE
			GetSequenceOfCodes(ref dxf_sb, 9, "$INSBASE");
			Get3DPoint(ref dxf_sb, new cPoint3D(0, 0, 0f));

			// EXTENTIONS
			GetSequenceOfCodes(ref dxf_sb, 9, "$EXTMIN");
			// Extents are taken from the caller and written as 10/20 pairs with no Z; they are not
			// computed from the entities here.
			Get2DPoint(ref dxf_sb, ext_min);
			GetSequenceOfCodes(ref dxf_sb, 9, "$EXTMAX");
			Get2DPoint(ref dxf_sb, ext_max);

			// LIMITS
			GetSequenceOfCodes(ref dxf_sb, 9, "$LIMMIN");
			Get2DPoint(ref dxf_sb, new PointF(0, 0) );
			GetSequenceOfCodes(ref dxf_sb, 9, "$LIMMAX");
			// Limits are fixed at 0,0 and 420,297, whatever the drawing's extents are.
			Get2DPoint(ref dxf_sb, new PointF(420.0f, 297.0f) );

			GetSequenceOfCodes(ref dxf_sb, 0, "ENDSEC");
			
		} // end FillHeaderSection

		// FillTablesSection
		//  1) FillTables_LTYPE
		//  2) FillTables_LAYER
		//  3) FillTables_STYLE
		private static void FillTablesSection(ref StringBuilder dxf_sb)
		{
			GetSequenceOfCodes(ref dxf_sb, 0, "SECTION");
			GetSequenceOfCodes(ref dxf_sb, 2, "TABLES");

			// LTYPE is written first, so that CONTINUOUS, which every layer references, is defined
			// before LAYER. STYLE supplies the style name that TEXT entities reference.
			FillTables_LTYPE(ref dxf_sb);
			FillTables_LAYER(ref dxf_sb);
			FillTables_STYLE(ref dxf_sb);
			
			GetSequenceOfCodes(ref dxf_sb, 0, "ENDSEC");
			
		} // end FillTablesSection

		// FillBlockSection
		//  1) $MODEL_SPACE
		//  2) $PAPER_SPACE
		private static void FillBlockSection(ref StringBuilder dxf_sb)
		{
			// Wraps FillBlock_Space's two BLOCK definitions in a SECTION/ENDSEC pair.
			GetSequenceOfCodes(ref dxf_sb, 0, "SECTION");
			GetSequenceOfCodes(ref dxf_sb, 2, "TABLES");

			FillBlock_Space(ref dxf_sb);
			
			GetSequenceOfCodes(ref dxf_sb, 0, "ENDSEC");
		}
		
		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// FillTables_LTYPE
		private static void FillTables_LTYPE(ref StringBuilder dxf_sb)
		{
			GetSequenceOfCodes(ref dxf_sb, 0, "TABLE");
			GetSequenceOfCodes(ref dxf_sb, 2, "LTYPE");
			// The count 3 matches the three FillLTYPE_Simple calls below; adding a line type means
			// raising it.
			GetSequenceOfCodes(ref dxf_sb, 70, "3");

			// A null pattern takes the else branch in FillLTYPE_Simple, writing 0 elements and
			// length 0, which gives a solid line.
			FillLTYPE_Simple(ref dxf_sb, "CONTINUOUS", "Solid Line", null);
			FillLTYPE_Simple(ref dxf_sb, "DASH", "Dash Line", new double[] { 12.0, -3.0 });
			// Traced through FillLTYPE_Simple: 73 is 4, the total length is 12+3+0+3 = 18 (written
			// 18.0), then four 49 groups follow: 12.0, -3.0, 0.0 and -3.0.
			FillLTYPE_Simple(ref dxf_sb, "DASH_DOT", "Dash Dot Line", new double[] { 12.0, -3.0, 0.0, -3.0 });
			
			GetSequenceOfCodes(ref dxf_sb, 0, "ENDTAB");
			
		} // end FillTables_LTYPE
		
		// FillLTYPE_Simple
		private static void FillLTYPE_Simple(ref StringBuilder dxf_sb, string line_name, string description, double[] pattern)
		{
			GetSequenceOfCodes(ref dxf_sb, 0, "LTYPE");
			// This name is what GetPenStyleCharacteristics returns and what layers and entities
			// write under code 6.
			GetSequenceOfCodes(ref dxf_sb, 2, line_name);
			GetSequenceOfCodes(ref dxf_sb, 70, "0");
			GetSequenceOfCodes(ref dxf_sb, 3, description);
			GetSequenceOfCodes(ref dxf_sb, 72, "65");
			
			// Null and empty arrays both take the else branch.
			if(pattern != null && pattern.Length > 0)
			{
				GetSequenceOfCodes(ref dxf_sb, 73, pattern.Length.ToString());

				int pattern_numel = pattern.Length;
				double total_pattern_length = 0;
				for(int i = 0; i < pattern_numel; i++)
				{
					// Absolute values are used, so negative entries add to the length instead of
					// reducing it.
					total_pattern_length += Math.Abs(pattern[i]);
				}
				GetSequenceOfCodes(ref dxf_sb, 40, total_pattern_length.ToString());
				
				for(int i = 0; i < pattern_numel; i++)
				{
					// One code 49 is written per element, in array order, with up to three
					// decimals.
					GetSequenceOfCodes(ref dxf_sb, 49, pattern[i].ToString());
				}
			}
			else
			{
				GetSequenceOfCodes(ref dxf_sb, 73, "0");
				GetSequenceOfCodes(ref dxf_sb, 40, "0");
			}
			
		} // end FillLTYPE_Simple
		
		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// FillTables_LAYER
		private static void FillTables_LAYER(ref StringBuilder dxf_sb)
		{
			GetSequenceOfCodes(ref dxf_sb, 0, "TABLE");
			GetSequenceOfCodes(ref dxf_sb, 2, "LAYER");
			// The count comes from the caller's list. The entries written are that list in order,
			// followed by the fixed ENTITY_LINE_SYMBOLS layer.
			int iVal = table_list.Count;
			GetSequenceOfCodes(ref dxf_sb, 70, iVal.ToString());

			for(int i=0; i<iVal; i++)
			{
				// Names are written as given, and duplicate names in the list produce duplicate
				// LAYER entries, since nothing here filters them.
				FillLAYER(ref dxf_sb, table_list[i]);
			}
			// Appended after the caller's layers, so entities can use this name whether or not the
			// list contains it.
			FillLAYER(ref dxf_sb, "ENTITY_LINE_SYMBOLS");

			GetSequenceOfCodes(ref dxf_sb, 0, "ENDTAB");
			
		} // end FillTables_LAYER
		
		// FillLAYER
		private static void FillLAYER(ref StringBuilder dxf_sb, string LayerName)
		{
			// Every layer gets flag 0, colour 7 and CONTINUOUS; the line type is defined in the
			// LTYPE table written before this one.
			GetSequenceOfCodes(ref dxf_sb, 0, "LAYER");
			GetSequenceOfCodes(ref dxf_sb, 2, LayerName);
			GetSequenceOfCodes(ref dxf_sb, 70, "0");
			int iVal = 7;		// 7 as in the default layer 0
			GetSequenceOfCodes(ref dxf_sb, 62, iVal.ToString());
			string strVal="CONTINUOUS";	// continuous as in the default layer 0
			GetSequenceOfCodes(ref dxf_sb, 6, strVal);
			
		} // end FillLAYER
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// FillTables_STYLE
		private static void FillTables_STYLE(ref StringBuilder dxf_sb)
		{
			GetSequenceOfCodes(ref dxf_sb, 0, "TABLE");
			GetSequenceOfCodes(ref dxf_sb, 2, "STYLE");
			// The count 1 matches the single STYLE entry that follows.
			GetSequenceOfCodes(ref dxf_sb, 70, "1");

			GetSequenceOfCodes(ref dxf_sb, 0, "STYLE");
			// TEXT entities reference this same name under code 7.
			GetSequenceOfCodes(ref dxf_sb, 2, DXF_StyleStandardTextName);
			GetSequenceOfCodes(ref dxf_sb, 70, "0");
			GetSequenceOfCodes(ref dxf_sb, 40, "0");	// 0 = text height not fixed
			GetSequenceOfCodes(ref dxf_sb, 41, DXF_TextWidthHeightRatio.ToString());	// Width Factor
			GetSequenceOfCodes(ref dxf_sb, 50, "0");	// Oblique angle in degrees
			GetSequenceOfCodes(ref dxf_sb, 71, "0");	// 2 = Text is backwards;	4 = Text is upside down
			GetSequenceOfCodes(ref dxf_sb, 42, "1");	// last height used
			GetSequenceOfCodes(ref dxf_sb, 3, DXF_StandardTrueTypeFontName);	// font
			// An empty value still produces the code line followed by a blank line, which keeps
			// the pair intact.
			GetSequenceOfCodes(ref dxf_sb, 4, "");	// NA for TrueType (TTF) fonts

			GetSequenceOfCodes(ref dxf_sb, 0, "ENDTAB");

		} // end void FillTables_STYLE

		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// FillBlock_Space
		private static void FillBlock_Space(ref StringBuilder dxf_sb)
		{
		 // 1) $MODEL_SPACE
			GetSequenceOfCodes(ref dxf_sb, 0, "BLOCK");
			// Each block is written as BLOCK…ENDBLK on layer 0, with base point 0,0,0 and an empty
			// code 1. The paper-space block carries 67 = 1 on both its BLOCK and its ENDBLK.
			GetSequenceOfCodes(ref dxf_sb, 8, "0");

			GetSequenceOfCodes(ref dxf_sb, 2, "$MODEL_SPACE");
			GetSequenceOfCodes(ref dxf_sb, 70, "0");
			Get3DPoint(ref dxf_sb, new cPoint3D(0, 0, 0f));
			GetSequenceOfCodes(ref dxf_sb, 3, "$MODEL_SPACE");
			GetSequenceOfCodes(ref dxf_sb, 1, "");
			GetSequenceOfCodes(ref dxf_sb, 0, "ENDBLK");
			GetSequenceOfCodes(ref dxf_sb, 8, "0");

		 // 2) $PAPER_SPACE
			GetSequenceOfCodes(ref dxf_sb, 0, "BLOCK");
			// block as paper space
			GetSequenceOfCodes(ref dxf_sb, 67, "1");
			GetSequenceOfCodes(ref dxf_sb, 8, "0");
			GetSequenceOfCodes(ref dxf_sb, 2, "$PAPER_SPACE");
			GetSequenceOfCodes(ref dxf_sb, 70, "0");
			Get3DPoint(ref dxf_sb, new cPoint3D(0, 0, 0f));
			GetSequenceOfCodes(ref dxf_sb, 3, "$PAPER_SPACE");
			GetSequenceOfCodes(ref dxf_sb, 1, "");
			GetSequenceOfCodes(ref dxf_sb, 0, "ENDBLK");
			GetSequenceOfCodes(ref dxf_sb, 67, "1");
			GetSequenceOfCodes(ref dxf_sb, 8, "0");
			
		} // end void FillBlock_Space
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_CommonGroupCodes
		private static void GetEntity_CommonGroupCodes(ref StringBuilder dxf_sb, string KindName, string LayerName, bool bDrawAsDefault, string line_type, float thickness, int color_index, bool bShowThickness = false)
		{
		 // common group codes
			GetSequenceOfCodes(ref dxf_sb, 0, KindName);	// "POLYLINE", "VERTEX", "TEXT", ...
			// The layer name goes through RemoveDiacritismFromText before it is written under code
			// 8.
			GetSequenceOfCodes(ref dxf_sb, 8, sellaTiaLPMain.RemoveDiacritismFromText(LayerName));

			// attributes
			if(!bDrawAsDefault)
			{
				// With explicit attributes, line_type is expected to name an LTYPE entry
				// (CONTINUOUS, DASH or DASH_DOT, as GetPenStyleCharacteristics supplies), and
				// color_index to be an index such as GetACIFromColor returns.
				GetSequenceOfCodes(ref dxf_sb, 6, line_type);
				GetSequenceOfCodes(ref dxf_sb, 62, color_index.ToString());
				// thickness only in few entities
				if(bShowThickness)
				{
					// Code 39 is extrusion thickness in DXF, so it is written as 0: the entities stay
					// flat. Only LINE, POLYLINE and VERTEX request it.
					GetSequenceOfCodes(ref dxf_sb, 39, "0");
				}				
			}
			// layer attributes
			else
			{
				// Default drawing writes CONTINUOUS and colour 256, so the entity takes its
				// layer's colour.
				GetSequenceOfCodes(ref dxf_sb, 6, "CONTINUOUS");
				GetSequenceOfCodes(ref dxf_sb, 62, "256");
			}
		} // end GetEntity_CommonGroupCodes

		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_TEXT
		// TextAlignment:
		// >The horizontal text justification type (integer, code 72), 
		// default = 0 (left aligned):	
		//  0=Left;	1=Center;	2=Right;	3=Aligned (if vertical alignment = 0);
		//  4=Middle (if vertical alignment = 0);	5=Fit (if vertical alignment = 0).

		// TextLineAlignment:
		// > The vertical text justification type (integer, code 73), 
		// default = 0 (baseline aligned):	
		//  0=Baseline;	1=Bottom;	2=Middle;	3=Top.
		internal static void GetEntity_TEXT(ref StringBuilder dxf_sb, PointF origin, string LayerName, string TextValue, float TextHeight, float TextAngle, StringAlignment TextAlignment, StringAlignment TextLineAlignment, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "TEXT", LayerName, bDrawAsDefault, line_type, thickness, color_index);
		 // START ENTITY -> TEXT
			Get3DPoint(ref dxf_sb, origin);
			// The height is written as given (2.5 becomes "2.5"). TEXT groups follow this order:
			// insertion point, height, value, angle, width factor, style, then justification.
			GetSequenceOfCodes(ref dxf_sb, 40, TextHeight.ToString());
			// Non-ASCII characters are escaped before code 1, so text values written to the file
			// are ASCII.
			TextValue = EncodeNonAsciiCharacters(TextValue);
			GetSequenceOfCodes(ref dxf_sb, 1, TextValue);
			// DXF reads code 50 in degrees, and no conversion is done here.
			GetSequenceOfCodes(ref dxf_sb, 50, TextAngle.ToString());
			GetSequenceOfCodes(ref dxf_sb, 41, DXF_TextWidthHeightRatio.ToString());
			GetSequenceOfCodes(ref dxf_sb, 7, DXF_StyleStandardTextName);

			// Near, Center and Far map to 0 (left), 1 (center) and 2 (right).
			switch(TextAlignment)
			{
				case StringAlignment.Far: 
					GetSequenceOfCodes(ref dxf_sb, 72, "2"); 
					break;
				case StringAlignment.Center:  
					GetSequenceOfCodes(ref dxf_sb, 72, "1"); 
					break;
				case StringAlignment.Near: 
					GetSequenceOfCodes(ref dxf_sb, 72, "0"); 
					break;
			}
			
			// horizontal alignment need a second point
			Get3DPoint(ref dxf_sb, origin, 1);

			// The alignment point written as 11/21/31 equals the insertion point, so the text is
			// anchored at origin whichever justification is chosen. The vertical mapping reverses
			// the order: Near gives 3 (top), Center 2 (middle) and Far 1 (bottom). Baseline 0 is
			// never written.
			switch(TextLineAlignment)
			{
				case StringAlignment.Far: 
					GetSequenceOfCodes(ref dxf_sb, 73, "1"); 
					break;
				case StringAlignment.Center:  
					GetSequenceOfCodes(ref dxf_sb, 73, "2"); 
					break;
				case StringAlignment.Near: 
					GetSequenceOfCodes(ref dxf_sb, 73, "3"); 
					break;
				default:
					break;
			}
		 // END ENTITY -> TEXT
		} // end void GetEntity_TEXT
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_POINT
		internal static void GetEntity_POINT(ref StringBuilder dxf_sb, PointF origin, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "POINT", LayerName, bDrawAsDefault, line_type, thickness, color_index);
			
		 // START ENTITY -> POINT
			Get3DPoint(ref dxf_sb, origin);
		 // END ENTITY -> POINT
		} // end void GetEntity_POINT
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_CIRCLE
		internal static void GetEntity_CIRCLE(ref StringBuilder dxf_sb, PointF origin, string LayerName, double radius, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "CIRCLE", LayerName, bDrawAsDefault, line_type, thickness, color_index);
			
		 // START ENTITY -> CIRCLE (2D)
			Get3DPoint(ref dxf_sb, origin);
			// The radius goes through ToString and then the decimal formatter, so 2.5 becomes
			// "2.5".
			GetSequenceOfCodes(ref dxf_sb, 40, radius.ToString());
		 // END ENTITY -> CIRCLE (2D)
			
		} // end void GetEntity_CIRCLE
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_ELLIPSE
		internal static void GetEntity_ELLIPSE(ref StringBuilder dxf_sb, PointF left_upstr_point, PointF right_dwnstr_point, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // for dxf_version >= 1014 (dxf2000)
		 // in dxf, an ellipse is described by the center, a major axis and the minor/major ratio,
		 // the start point and the end point (0=full ellipse)
			
			// build the important center point
			PointF origin = new PointF((left_upstr_point.X + right_dwnstr_point.X) / 2.0f, (left_upstr_point.Y + right_dwnstr_point.Y) / 2.0f);
			
			// define the diference
			double X_diff = Math.Abs(right_dwnstr_point.X - left_upstr_point.X);
			// Worked case: corners (0,0) and (10,4) give origin (5,2), X_diff 10 and Y_diff 4. On
			// the native path the major axis point is (5,0), relative to the center, with ratio
			// 0.4. On the approximation path GetPointsOf_ELLIPSE gets semi-axes 5 and 2.
			double Y_diff = Math.Abs(right_dwnstr_point.Y - left_upstr_point.Y);			
			// dxf_version selects between a native ELLIPSE entity and shapes that the AC1009
			// format also has: a circle or a closed polyline.
			if(dxf_version >= 1014)
			{	
				// reorder depending on the bigger axis (it leave as default at the bottom)
				// X-axis a larger
				if(X_diff > Y_diff)
				{
					// Abs keeps the axis vector positive whichever corner is on the right.
					// Dividing by the larger difference keeps the ratio below 1.
					PointF major_axis_point = new PointF(Math.Abs(right_dwnstr_point.X - origin.X), 0.0f);
					double minor_major_ratio = Y_diff / X_diff;					
					GetEntity_ELLIPSE(ref dxf_sb, origin, LayerName, major_axis_point, minor_major_ratio, bDrawAsDefault, line_type, thickness, color_index);
				}
				// Y-axis a larger
				else if(X_diff<Y_diff)
				{
					// The Y-major case mirrors the X case, with the axis along Y.
					PointF major_axis_point = new PointF(0.0f, Math.Abs(right_dwnstr_point.Y - origin.Y));
					double minor_major_ratio = X_diff / Y_diff;					
					GetEntity_ELLIPSE(ref dxf_sb, origin, LayerName, major_axis_point, minor_major_ratio, bDrawAsDefault, line_type, thickness, color_index);
				}
				else
				{
					// Equal differences, including a zero-size box, produce a CIRCLE instead of an
					// ELLIPSE with ratio 1.
					double radius = X_diff / 2.0;
					GetEntity_CIRCLE(ref dxf_sb, origin, LayerName, radius, bDrawAsDefault, line_type, thickness, color_index);
				}
			}
			else // for dxf_version <= 1011
			{
				if(X_diff!= Y_diff)
				{
					// approximated as a closed polyline from the center and both radii
					List<PointF> vertexes = sellaTiaLPMain.GetPointsOf_ELLIPSE(origin, X_diff / 2.0, Y_diff / 2.0, 0);
					// is_closed is true, so the polyline joins its last vertex back to the first.
					GetEntity_POLYLINE(ref dxf_sb, vertexes, LayerName, true, bDrawAsDefault, line_type, thickness, color_index);
				}
				else
				{
					// Equal differences give a circle of radius X_diff/2 here as well; a box of 6
					// by 6 gives radius 3.
					double radius = X_diff / 2.0;
					GetEntity_CIRCLE(ref dxf_sb, origin, LayerName, radius, bDrawAsDefault, line_type, thickness, color_index);
				}
			}

		} // end void GetEntity_ELLIPSE

		// GetEntity_ELLIPSE
		private static void GetEntity_ELLIPSE(ref StringBuilder dxf_sb, PointF origin, string LayerName, PointF major_axis_point, double minor_major_ratio, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "ELLIPSE", LayerName, bDrawAsDefault, line_type, thickness, color_index);
			
		 // START ENTITY -> ELLIPSE
			GetSequenceOfCodes(ref dxf_sb, 100, "AcDbEllipse");
			
			// center
			Get3DPoint(ref dxf_sb, origin);
			
			// centre to corner of semi-major axis
			Get3DPoint(ref dxf_sb, major_axis_point, 1);
			
			// Minor/major ratio
			GetSequenceOfCodes(ref dxf_sb, 40, minor_major_ratio.ToString());
			
			// Starting angle (0 = full ellipse)
			GetSequenceOfCodes(ref dxf_sb, 41, "0");
			
			// Ending angle (2π = full ellipse)
			GetSequenceOfCodes(ref dxf_sb, 42, (2.0 * Math.PI).ToString());
		 // END ENTITY -> ELLIPSE
			
		} // end void GetEntity_ELLIPSE
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_LINE
		internal static void GetEntity_LINE(ref StringBuilder dxf_sb, float start_x, float start_y, float end_x, float end_y, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
			PointF start_point = new PointF(start_x, start_y);
			PointF end_point = new PointF(end_x, end_y);
			
			// This overload only packs the coordinates into points and delegates.
			GetEntity_LINE(ref dxf_sb, start_point, end_point, LayerName, bDrawAsDefault, line_type, thickness, color_index);
		}
		
		// GetEntity_LINE
		internal static void GetEntity_LINE(ref StringBuilder dxf_sb, PointF start_point, PointF end_point, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "LINE", LayerName, bDrawAsDefault, line_type, thickness, color_index, true);
			
		 // START ENTITY -> LINE (2D)
			Get3DPoint(ref dxf_sb, start_point);
			// The end point uses shift 1 (11/21/31). LINE asks GetEntity_CommonGroupCodes for code
			// 39, which is written as 0.0 when attributes are explicit.
			Get3DPoint(ref dxf_sb, end_point, 1);
		 // END ENTITY -> LINE (2D)
			
		} // end void GetEntity_LINE
		
		//- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_POLYLINE
		internal static void GetEntity_POLYLINE(ref StringBuilder dxf_sb, List<PointF> vertexes, string LayerName, bool is_closed, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
			// CAUTION:
			// The main POLYLINE entity itself does not hold vertex coordinates but merely the overall entity type. 
			// It is immediately followed by as many VERTEX entities as are necessary to specify the vertices of the polyline.
			// The sequence of vertex entities is concluded by a SEQEND entity, which may also specify some common properties for all of these entities
			
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "POLYLINE", LayerName, bDrawAsDefault, line_type, thickness, color_index, true);

		 // START ENTITY -> POLYLINE
			GetSequenceOfCodes(ref dxf_sb, 66, "1");	// 1 = Vertexes follow; AS ALWAYS
			// Flag 9 closes the polyline and marks it 3D, as its vertexes are. An open one gets 8,
			// marking it a 3D polyline.
			if(is_closed)
			{
				GetSequenceOfCodes(ref dxf_sb, 70, "9");	// closed 3D polyline
			}
			else // otherwise not closed polyline
			{
				GetSequenceOfCodes(ref dxf_sb, 70, "8");	// 8 = 3D polyline
			}

			// Codes 40 and 41 are the default start and end widths, both set from thickness: a
			// 2-pixel pen (0.2) gives segments 0.2 wide. Each VERTEX repeats the same pair.
			GetSequenceOfCodes(ref dxf_sb, 40, thickness.ToString());
			GetSequenceOfCodes(ref dxf_sb, 41, thickness.ToString());
			
			// Each vertex becomes its own VERTEX entity with the polyline's layer and attributes.
			// An empty list still writes the POLYLINE header and SEQEND, and a null list throws on
			// Count.
			for(int i=0; i< vertexes.Count; i++)
			{
				GetEntity_VERTEX(ref dxf_sb, vertexes[i], LayerName, bDrawAsDefault, line_type, thickness, color_index);
			}
			GetSequenceOfCodes(ref dxf_sb, 0, "SEQEND");
		 // END ENTITY -> POLYLINE

		} // end void GetEntity_POLYLINE

		// GetEntity_POLYLINE -- vertex entity
		private static void GetEntity_VERTEX(ref StringBuilder dxf_sb, PointF origin, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // common group codes
			GetEntity_CommonGroupCodes(ref dxf_sb, "VERTEX", LayerName, bDrawAsDefault, line_type, thickness, color_index, true);
			
		 // START ENTITY -> VERTEX
			Get3DPoint(ref dxf_sb, origin);
			GetSequenceOfCodes(ref dxf_sb, 40, thickness.ToString());
			GetSequenceOfCodes(ref dxf_sb, 41, thickness.ToString());
			// Flag 32 marks a vertex of a 3D polyline, matching the 8 or 9 flag on the POLYLINE
			// header.
			GetSequenceOfCodes(ref dxf_sb, 70, "32");
		 // END ENTITY -> VERTEX
			
		} // end void GetEntity_VERTEX
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// GetEntity_RECT
		internal static void GetEntity_RECT(ref StringBuilder dxf_sb, PointF left_upper_point, PointF right_dwnstr_point, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
			// in dxf the rectangle is a closed polyline (4 vertices)
			List<PointF> vertexes = new List<PointF>();
			// The corners are listed in order around the box: with (0,10) and (20,0) the vertices
			// are (0,10), (20,10), (20,0) and (0,0). The closed flag adds the final edge.
			vertexes.Add(left_upper_point);
			vertexes.Add(new PointF(right_dwnstr_point.X, left_upper_point.Y));
			vertexes.Add(right_dwnstr_point);
			vertexes.Add(new PointF(left_upper_point.X, right_dwnstr_point.Y));
			// is closed polyline
			GetEntity_POLYLINE(ref dxf_sb, vertexes, LayerName, true, bDrawAsDefault, line_type, thickness, color_index);

		} // end void GetEntity_RECT
		
		// GetEntity_RECT
		internal static void GetEntity_RECT(ref StringBuilder dxf_sb, PointF left_upper_point, float width, float height, float rotation_angle, string LayerName, bool bDrawAsDefault, string line_type = "", float thickness = 0.0f, int color_index = 0)
		{
		 // NOTE: in acad, the "width" must be rotated, it does not work simply progressive.
			List<PointF> vertexes = new List<PointF>();

			// top-left vertex (1)
			// common point the start point
			vertexes.Add(left_upper_point);
			
			// top-right vertex (2)
			PointF top_rght_vrtx = new PointF(left_upper_point.X, left_upper_point.Y);
			// Offsets are taken in the rectangle's own frame, with width along +X and height along
			// -Y. They are then rotated by rotation_angle in radians, as Math.Cos and Math.Sin
			// expect, and added to the start corner.
			float adv_x = width;
			float adv_y = 0.0f;
			// rotation
			top_rght_vrtx.X += (float)(adv_x * Math.Cos(rotation_angle)) - (float)(adv_y*Math.Sin(rotation_angle));
			top_rght_vrtx.Y += (float)(adv_x * Math.Sin(rotation_angle)) + (float)(adv_y*Math.Cos(rotation_angle));
			vertexes.Add(top_rght_vrtx);
			
			// down-right vertex (3)
			PointF dwn_rght_vrtx = new PointF(left_upper_point.X, left_upper_point.Y);
			adv_x = width;
			adv_y = -height;
			// rotation
			dwn_rght_vrtx.X += (float)(adv_x * Math.Cos(rotation_angle)) - (float)(adv_y*Math.Sin(rotation_angle));
			// Worked case: start (0,0), width 4, height 2, angle π/2. Vertex 2 is about (0,4).
			// Vertex 3 is (4·0 − (−2)·1, 4·1 + (−2)·0) = (2,4). Vertex 4 is (2,0). Angle 0 gives
			// (0,0), (4,0), (4,−2), (0,−2).
			dwn_rght_vrtx.Y += (float)(adv_x * Math.Sin(rotation_angle)) + (float)(adv_y*Math.Cos(rotation_angle));
			vertexes.Add(dwn_rght_vrtx);
			
			// down-left vertex (4)
			PointF dwn_lft_vrtx = new PointF(left_upper_point.X, left_upper_point.Y);
			adv_x = 0.0f;
			adv_y = -height;
			// rotation
			dwn_lft_vrtx.X += (float)(adv_x * Math.Cos(rotation_angle)) - (float)(adv_y*Math.Sin(rotation_angle));
			dwn_lft_vrtx.Y += (float)(adv_x * Math.Sin(rotation_angle)) + (float)(adv_y*Math.Cos(rotation_angle));
			// The four vertices are then passed as a closed polyline, so no fifth point back to
			// the start is needed.
			vertexes.Add(dwn_lft_vrtx);

			// POLYLINE, VERTEX and SEQEND
			// is closed polyline
			GetEntity_POLYLINE(ref dxf_sb, vertexes, LayerName, true, bDrawAsDefault, line_type, thickness, color_index);

		} // end void GetEntity_RECT
		
	 //- - - - - - - - - - - - - - - - - - - - - - - - - - -
		// AcadColorIndexArray
		private static byte[][] AcadColorIndexArray = null;
		
		// FillIndexRGB -- Array by default Autocad
		private static void FillIndexRGB()
		{
				// Rows are indexed by colour index and hold three bytes each, in R, G, B order as
				// GetACIFromColor reads them. The search reads rows 1 to 255, so the table must
				// keep 256 rows in index order.
				AcadColorIndexArray = new byte[][]{
				// 0 - 9: BYBLOCK/BYLAYER/Speed colours

				// 0
				new byte[]{  0,   0,   0 },
				new byte[]{255,   0,   0 },
				new byte[]{255, 255,   0 },
				new byte[]{  0, 255,   0 },
				new byte[]{  0, 255, 255 },
				new byte[]{  0,   0, 255 }, // 5
				new byte[]{255,   0, 255 },
				new byte[]{255, 255, 255 }, // 7
				new byte[]{128, 128, 128 },
				new byte[]{192, 192, 192 }, // 9

				// 10-249: Hues. ACI Level 1
				// 0
				new byte[]{255,   0,   0 },
				new byte[]{255, 127, 127 },
				new byte[]{204,   0,   0 },
				new byte[]{204, 102, 102 },
				new byte[]{153,   0,   0 },
				new byte[]{153,  76,  76 }, // 5
				new byte[]{127,   0,   0 },
				new byte[]{127,  63,  63 },
				new byte[]{ 76,   0,   0 },
				new byte[]{ 76,  38,  38 },

				// 10
				new byte[]{255,  63,   0 },
				new byte[]{255, 159, 127 },
				new byte[]{204,  51,   0 },
				new byte[]{204, 127, 102 },
				new byte[]{153,  38,   0 },
				new byte[]{153,  95,  76 }, // 5
				new byte[]{127,  31,   0 },
				new byte[]{127,  79,  63 },
				new byte[]{ 76,  19,   0 },
				new byte[]{ 76,  47,  38 },

				// 20
				new byte[]{255, 127,   0 },
				new byte[]{255, 191, 127 },
				new byte[]{204, 102,   0 },
				new byte[]{204, 153, 102 },
				new byte[]{153,  76,   0 },
				new byte[]{153, 114,  76 }, // 5
				new byte[]{127,  63,   0 },
				new byte[]{127,  95,  63 },
				new byte[]{ 76,  38,   0 },
				new byte[]{ 76,  57,  38 },

				// 30
				new byte[]{255, 191,   0 },
				new byte[]{255, 223, 127 },
				new byte[]{204, 153,   0 },
				new byte[]{204, 178, 102 },
				new byte[]{153, 114,   0 },
				new byte[]{153, 133,  76 }, // 5
				new byte[]{127,  95,   0 },
				new byte[]{127, 111,  63 },
				new byte[]{ 76,  57,   0 },
				new byte[]{ 76,  66,  38 },

				// 40
				new byte[]{255, 255,   0 },
				new byte[]{255, 255, 127 },
				new byte[]{204, 204,   0 },
				new byte[]{204, 204, 102 },
				new byte[]{152, 152,   0 },
				new byte[]{152, 152,  76 }, // 5
				new byte[]{127, 127,   0 },
				new byte[]{127, 127,  63 },
				new byte[]{ 76,  76,   0 },
				new byte[]{ 76,  76,  38 },

				// 50
				new byte[]{191, 255,   0 },
				new byte[]{223, 255, 127 },
				new byte[]{153, 204,   0 },
				new byte[]{178, 204, 102 },
				new byte[]{114, 152,   0 },
				new byte[]{133, 152,  76 }, // 5
				new byte[]{ 95, 127,   0 },
				new byte[]{111, 127,  63 },
				new byte[]{ 57,  76,   0 },
				new byte[]{ 66,  76,  38 },

				// 60
				new byte[]{127, 255,   0 },
				new byte[]{191, 255, 127 },
				new byte[]{102, 204,   0 },
				new byte[]{153, 204, 102 },
				new byte[]{ 76, 152,   0 },
				new byte[]{114, 152,  76 }, // 5
				new byte[]{ 63, 127,   0 },
				new byte[]{ 95, 127,  63 },
				new byte[]{ 38,  76,   0 },
				new byte[]{ 57,  76,  38 },

				// 70
				new byte[]{ 63, 255,   0 },
				new byte[]{159, 255, 127 },
				new byte[]{ 51, 204,   0 },
				new byte[]{127, 204, 102 },
				new byte[]{ 38, 152,   0 },
				new byte[]{ 95, 152,  76 }, // 5
				new byte[]{ 31, 127,   0 },
				new byte[]{ 79, 127,  63 },
				new byte[]{ 19,  76,   0 },
				new byte[]{ 47,  76,  38 },

				// 80
				new byte[]{  0, 255,   0 },
				new byte[]{127, 255, 127 },
				new byte[]{  0, 204,   0 },
				new byte[]{102, 204, 102 },
				new byte[]{  0, 152,   0 },
				new byte[]{ 76, 152,  76 }, // 5
				new byte[]{  0, 127,   0 },
				new byte[]{ 63, 127,  63 },
				new byte[]{  0,  76,   0 },
				new byte[]{ 38,  76,  38 },

				// 90
				new byte[]{  0, 255,  63 },
				new byte[]{127, 255, 159 },
				new byte[]{  0, 204,  51 },
				new byte[]{102, 204, 127 },
				new byte[]{  0, 152,  38 },
				new byte[]{ 76, 152,  95 }, // 5
				new byte[]{  0, 127,  31 },
				new byte[]{ 63, 127,  79 },
				new byte[]{  0,  76,  19 },
				new byte[]{ 38,  76,  47 },

				// 100
				new byte[]{  0, 255, 127 },
				new byte[]{127, 255, 191 },
				new byte[]{  0, 204, 102 },
				new byte[]{102, 204, 153 },
				new byte[]{  0, 152,  76 },
				new byte[]{ 76, 152, 114 }, // 5
				new byte[]{  0, 127,  63 },
				new byte[]{ 63, 127,  95 },
				new byte[]{  0,  76,  38 },
				new byte[]{ 38,  76,  57 },

				// 110
				new byte[]{  0, 255, 191 },
				new byte[]{127, 255, 223 },
				new byte[]{  0, 204, 153 },
				new byte[]{102, 204, 178 },
				new byte[]{  0, 152, 114 },
				new byte[]{ 76, 152, 133 }, // 5
				new byte[]{  0, 127,  95 },
				new byte[]{ 63, 127, 111 },
				new byte[]{  0,  76,  57 },
				new byte[]{ 38,  76,  66 },

				// 120
				new byte[]{  0, 255, 255 },
				new byte[]{127, 255, 255 },
				new byte[]{  0, 204, 204 },
				new byte[]{102, 204, 204 },
				new byte[]{  0, 152, 152 },
				new byte[]{ 76, 152, 152 }, // 5
				new byte[]{  0, 127, 127 },
				new byte[]{ 63, 127, 127 },
				new byte[]{  0,  76,  76 },
				new byte[]{ 38,  76,  76 },

				// 130
				new byte[]{  0, 191, 255 },
				new byte[]{127, 223, 255 },
				new byte[]{  0, 153, 204 },
				new byte[]{102, 178, 204 },
				new byte[]{  0, 114, 152 },
				new byte[]{ 76, 133, 152 }, // 5
				new byte[]{  0,  95, 127 },
				new byte[]{ 63, 111, 127 },
				new byte[]{  0,  57,  76 },
				new byte[]{ 38,  66,  76 },

				// 140
				new byte[]{  0, 127, 255 },
				new byte[]{127, 191, 255 },
				new byte[]{  0, 102, 204 },
				new byte[]{102, 153, 204 },
				new byte[]{  0,  76, 152 },
				new byte[]{ 76, 114, 152 }, // 5
				new byte[]{  0,  63, 127 },
				new byte[]{ 63,  95, 127 },
				new byte[]{  0,  38,  76 },
				new byte[]{ 38,  57,  76 },

				// 150
				new byte[]{  0,  63, 255 },
				new byte[]{127, 159, 255 },
				new byte[]{  0,  51, 204 },
				new byte[]{102, 127, 204 },
				new byte[]{  0,  38, 152 },
				new byte[]{ 76,  95, 152 }, // 5
				new byte[]{  0,  31, 127 },
				new byte[]{ 63,  79, 127 },
				new byte[]{  0,  19,  76 },
				new byte[]{ 38,  47,  76 },

				// 160
				new byte[]{  0,   0, 255 },
				new byte[]{127, 127, 255 },
				new byte[]{  0,   0, 204 },
				new byte[]{102, 102, 204 },
				new byte[]{  0,   0, 152 },
				new byte[]{ 76,  76, 152 }, // 5
				new byte[]{  0,   0, 127 },
				new byte[]{ 63,  63, 127 },
				new byte[]{  0,   0,  76 },
				new byte[]{ 38,  38,  76 },

				// 170
				new byte[]{ 63,   0, 255 },
				new byte[]{159, 127, 255 },
				new byte[]{ 51,   0, 204 },
				new byte[]{127, 102, 204 },
				new byte[]{ 38,   0, 152 },
				new byte[]{ 95,  76, 152 }, // 5
				new byte[]{ 31,   0, 127 },
				new byte[]{ 79,  63, 127 },
				new byte[]{ 19,   0,  76 },
				new byte[]{ 47,  38,  76 },

				// 180
				new byte[]{127,   0, 255 },
				new byte[]{191, 127, 255 },
				new byte[]{102,   0, 204 },
				new byte[]{153, 102, 204 },
				new byte[]{ 76,   0, 152 },
				new byte[]{114,  76, 152 }, // 5
				new byte[]{ 63,   0, 127 },
				new byte[]{ 95,  63, 127 },
				new byte[]{ 38,   0,  76 },
				new byte[]{ 57,  38,  76 },

				// 190
				new byte[]{191,   0, 255 },
				new byte[]{223, 127, 255 },
				new byte[]{153,   0, 204 },
				new byte[]{178, 102, 204 },
				new byte[]{114,   0, 152 },
				new byte[]{133,  76, 152 }, // 5
				new byte[]{ 95,   0, 127 },
				new byte[]{111,  63, 127 },
				new byte[]{ 57,   0,  76 },
				new byte[]{ 66,  38,  76 },

				// 200
				new byte[]{255,   0, 255 },
				new byte[]{255, 127, 255 },
				new byte[]{204,   0, 204 },
				new byte[]{204, 102, 204 },
				new byte[]{152,   0, 152 },
				new byte[]{152,  76, 152 }, // 5
				new byte[]{127,   0, 127 },
				new byte[]{127,  63, 127 },
				new byte[]{ 76,   0,  76 },
				new byte[]{ 76,  38,  76 },

				// 210
				new byte[]{255,   0, 191 },
				new byte[]{255, 127, 223 },
				new byte[]{204,   0, 153 },
				new byte[]{204, 102, 178 },
				new byte[]{152,   0, 114 },
				new byte[]{152,  76, 133 }, // 5
				new byte[]{127,   0,  95 },
				new byte[]{127,  63, 111 },
				new byte[]{ 76,   0,  57 },
				new byte[]{ 76,  38,  66 },

				// 220
				new byte[]{255,   0, 127 },
				new byte[]{255, 127, 191 },
				new byte[]{204,   0, 102 },
				new byte[]{204, 102, 153 },
				new byte[]{152,   0,  76 },
				new byte[]{152,  76, 114 }, // 5
				new byte[]{127,   0,  63 },
				new byte[]{127,  63,  95 },
				new byte[]{ 76,   0,  38 },
				new byte[]{ 76,  38,  57 },

				// 230
				new byte[]{255,   0,  63 },
				new byte[]{255, 127, 159 },
				new byte[]{204,   0,  51 },
				new byte[]{204, 102, 127 },
				new byte[]{152,   0,  38 },
				new byte[]{152,  76,  95 }, // 5
				new byte[]{127,   0,  31 },
				new byte[]{127,  63,  79 },
				new byte[]{ 76,   0,  19 },
				new byte[]{ 76,  38,  47 },

				// ACI Level 2
				// 250 - 255
				new byte[]{  0,   0,   0 },
				new byte[]{ 51,  51,  51 },
				new byte[]{102, 102, 102 },
				new byte[]{153, 153, 153 },
				new byte[]{204, 204, 204 },
				new byte[]{255, 255, 255 },
				};
		} // end void FillIndexRGB
		
		// GetACIFromColor
		internal static int GetACIFromColor(Color style_color)
		{
			// Built on first use and kept for the rest of the process.
			if(AcadColorIndexArray == null)
			{
				FillIndexRGB();
				
			}
			
			// Only R, G and B are read; the colour's alpha plays no part.
			byte R = style_color.R;
			byte G = style_color.G;
			byte B = style_color.B;
			double min_total_rgb = double.MaxValue;
			int iaci = 0;
			
			// for ByLayer black and White layers
			if( (R==G&&R==B) && (R==0 || R==255) )
			{
				// Pure black and pure white both map to 7 without any search.
				iaci = 7;
			}
			// for the rest of the colors
			else
			{
				// Finds the nearest row by squared RGB distance over indexes 1 to 255; index 0 is
				// never considered. Because the comparison is strict, the lower index wins a tie.
				// The first row always beats MaxValue, so the result is at least 1.
				for(int i=1; i<256; i++)
				{
					double diff_total_rgb = Math.Pow(R-AcadColorIndexArray[i][0], 2) + Math.Pow(G-AcadColorIndexArray[i][1], 2) + Math.Pow(B-AcadColorIndexArray[i][2], 2);
					if(diff_total_rgb < min_total_rgb)
					{
						min_total_rgb = diff_total_rgb;
						iaci = i;
					}
				}
				// index 250 is mapped to 7
				if(iaci == 250)
				{
					iaci = 7;
				}
			}
			// The result is 7 or a value from 1 to 255 other than 250. ByLayer 256 comes only from
			// GetPenStyleCharacteristics when the pen is null.
			return iaci;
		}
		
	} // end sellaTiaLPDXF
} // end namespace
