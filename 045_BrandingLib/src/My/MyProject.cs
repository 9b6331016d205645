using System.CodeDom.Compiler;
using System.ComponentModel;
using Microsoft.VisualBasic.CompilerServices;

namespace BrandingLib.My
{
	[GeneratedCode("MyTemplate", "12.0.0.0")]
	[StandardModule]
	[EditorBrowsable(EditorBrowsableState.Never)]
	internal sealed class MyProject
	{
		private static MyApplication m_App;

		internal static MyApplication Application
		{
			get
			{
				if (m_App == null) m_App = new MyApplication();
				return m_App;
			}
		}
	}
}
