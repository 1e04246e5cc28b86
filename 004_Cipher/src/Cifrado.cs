/*
 * Turns text into symbols and back: each character's decimal code becomes three symbols from a
 * ten-symbol table, and DeCodifica reads the whole string backwards to recover the codes.
 */
using System;
using System.Windows.Forms;

namespace Cipher {
public class Cifrado
{
	/// <summary>
	/// Position 0 to 9 in this string stands for decimal digit 0 to 9.
	/// </summary>
	private string strValues = "aZ@By&cX#*";


	public string Codifica( string strCadena )
	{
		int Numero, K1;
		char Letra;
		string Par, KK1, Tmp;

		if ( strCadena.Length < 1 )
			return "";

		Numero = 0;
		K1 = 0;
		Par = "";
		KK1 = "";
		Tmp = "";
		Numero = 0;
		for (Numero = 0; Numero < strCadena.Length; Numero++ )
		{
			Letra = Convert.ToChar( strCadena.Substring( Numero, 1 ) );
			K1 = Letra;

			// 'A' has code 65, which becomes "065".
			Par = K1.ToString("000");

			// Digits are written units first, so "065" gives '&', 'c', 'a', that is "&ca".
			K1 = Convert.ToInt16( Par.Substring( 2, 1 ) );
			KK1 = strValues.Substring( K1, 1 );
			K1 = Convert.ToInt16( Par.Substring( 1, 1 ) );
			KK1 = KK1 + strValues.Substring( K1, 1 );
			K1 = Convert.ToInt16( Par.Substring( 0, 1 ) );
			KK1 = KK1 + strValues.Substring( K1, 1 );

			// Prepending reverses the order of the characters.
			Tmp = KK1 + Tmp;
		}
		return Tmp;
	}
	//***************************

	public string DeCodifica( string strCadenaCodificada )
	{
		if (strCadenaCodificada.Length < 1)
			return "";

		string KK1 = "";
		int k1 = 0;
		int kk1 = 0;
		string Tmp1 = "";
		k1 = 0;
		for (k1 = 0; k1 < strCadenaCodificada.Length; k1++ )
		{
			KK1 = strCadenaCodificada.Substring(k1, 1);
			kk1 = strValues.IndexOf(KK1, 0);
			// Prepending puts the digits back in order, so "&ca" yields "065".
			Tmp1 = Convert.ToString(kk1) + Tmp1;
		}


		string codifica = "";
		int grupo = 0;
		char vLetra;
		k1 = 0;
		// Each three digits form one character code.
		for (k1 = 0; k1 < Tmp1.Length; k1 += 3 )
		{
			KK1 = Tmp1.Substring(k1, 3);

			grupo = Convert.ToInt16(KK1);
			vLetra = (char)grupo;
			codifica = codifica + vLetra.ToString();
		}
		return codifica;
	}
}	//class
}	//name space
