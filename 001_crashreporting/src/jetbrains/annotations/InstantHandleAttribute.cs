using System;

namespace crashreporting.jetbrains.annotations
{
  /// <summary>
  /// Indicates that a delegate parameter is guaranteed to be invoked before an attributed method exits. 
  /// From inside such a method, the compiler will assume that any assignment to a captured variable 
  /// (done by a lambda, anonymous method or local delegate function) is completed before the next statement following the method call.
  /// </summary>
  /// <example>
  /// <code>
  /// [InstantHandle]
  /// internal static T MySynchronized&lt;T&gt;(Func&lt;T&gt; f)
  /// {
  ///   Monitor.Enter();
  ///   var ret = f();
  ///   Monitor.Exit();
  ///   return ret;
  /// }
  /// 
  /// public class Uses
  /// {
  ///   public void Oops()
  ///   {
  ///     string oops = null;
  ///     Synchronized(() => oops = "...");
  ///     Console.WriteLine(oops); // compiler doesn't print a warning 
  ///   }
  /// }
  /// </code>
  /// </example>
  [AttributeUsage(AttributeTargets.Parameter, Inherited = true)]
  public sealed class InstantHandleAttribute : Attribute
  {
  }
}
