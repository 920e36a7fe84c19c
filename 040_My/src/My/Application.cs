/*
 * Gives a web project the Visual Basic My objects. Computer, Log and User are created on first use
 * and kept per context by ThreadSafeObjectProvider. Request and Response are read from the current
 * HttpContext on every access. MyComputer is the type the Computer provider builds: a
 * ServerComputer with a public parameterless constructor, so it meets the provider's new()
 * constraint.
 */
namespace My
{
	using Microsoft.VisualBasic;
	using Microsoft.VisualBasic.ApplicationServices;
	using Microsoft.VisualBasic.CompilerServices;
	using System;
	using System.CodeDom.Compiler;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Diagnostics;
	using System.Runtime.InteropServices;
	using System.Web;
	using System.Web.UI;

	[StandardModule, HideModuleName, GeneratedCode("MyTemplate", "11.0.0.0")]
	internal sealed class MyProject
	{
		/// <summary>
		/// Each provider keeps its own instance for each context, held in its own ContextValue.
		/// </summary>
		private static readonly ThreadSafeObjectProvider<MyComputer> m_ComputerObjectProvider = new ThreadSafeObjectProvider<MyComputer>();
		private static readonly ThreadSafeObjectProvider<Microsoft.VisualBasic.Logging.AspLog> m_LogObjectProvider = new ThreadSafeObjectProvider<Microsoft.VisualBasic.Logging.AspLog>();
		private static readonly ThreadSafeObjectProvider<WebUser> m_UserObjectProvider = new ThreadSafeObjectProvider<WebUser>();

		[HelpKeyword("My.Computer")]
		internal static MyComputer Computer
		{
			[DebuggerHidden] get { return m_ComputerObjectProvider.GetInstance; }
		}

		[HelpKeyword("My.Application.Log")]
		internal static Microsoft.VisualBasic.Logging.AspLog Log
		{
			[DebuggerHidden] get { return m_LogObjectProvider.GetInstance; }
		}

		[HelpKeyword("My.Request")]
		internal static HttpRequest Request
		{
			[DebuggerHidden] get
			{
				var current = HttpContext.Current;
				// Outside a request HttpContext.Current is null, so this returns null instead of
				// throwing; Response below works the same way.
				return (current != null) ? current.Request : null;
			}
		}

		[HelpKeyword("My.Response")]
		internal static HttpResponse Response
		{
			[DebuggerHidden] get
			{
				var current = HttpContext.Current;
				return (current != null) ? current.Response : null;
			}
		}

		[HelpKeyword("My.User")]
		internal static WebUser User
		{
			[DebuggerHidden] get { return m_UserObjectProvider.GetInstance; }
		}

		[ComVisible(false), EditorBrowsable(EditorBrowsableState.Never)]
		internal sealed class ThreadSafeObjectProvider<T> where T : new()
		{
			private readonly Microsoft.VisualBasic.MyServices.Internal.ContextValue<T> m_Context = new Microsoft.VisualBasic.MyServices.Internal.ContextValue<T>();

			internal T GetInstance
			{
				[DebuggerHidden]
				get
				{
					var instance = this.m_Context.Value;
					// The first read in a context finds no stored value and creates one; storing
					// it makes later reads in that context return the same object.
					if (instance == null)
					{
						instance = Activator.CreateInstance<T>();
						this.m_Context.Value = instance;
					}

					return instance;
				}
			}
		}
	}
}

namespace My
{
	using Microsoft.VisualBasic.Devices;
	using System.CodeDom.Compiler;
	using System.ComponentModel;
	using System.Diagnostics;

	[EditorBrowsable(EditorBrowsableState.Never), GeneratedCode("MyTemplate", "11.0.0.0")]
	internal class MyComputer : ServerComputer
	{
		/// <summary>
		/// Activator.CreateInstance&lt;T&gt; in the provider calls this constructor.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never), DebuggerHidden()]
		public MyComputer() : base()
		{
		}
	}
}
