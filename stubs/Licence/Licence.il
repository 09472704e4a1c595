// Stand-in of the licence module that 010_Publics and 008_E load from their own resources with
// Assembly.Load; the original is not in the repo. It holds only the members their code calls, and
// answers every licence question as unlicensed: nothing here passes a check. Written in IL because
// 008 finds its class by a hidden name, whose id as text ("1188") is no C# identifier.

.assembly extern mscorlib
{
  .publickeytoken = (B7 7A 5C 56 19 34 E0 89)
  .ver 4:0:0:0
}
.assembly Licence
{
  .ver 1:0:0:0
}
.module Licence.dll

// Registration questions (010 Methods.getInof).
.class public auto ansi beforefieldinit PrimaryType extends [mscorlib]System.Object
{
  // The registration fields: [0] the registration state, [1] the registration code.
  // Unlicensed: state 0 and no code.
  .method public hidebysig instance string[] InForm() cil managed
  {
    ldc.i4.2
    newarr [mscorlib]System.String
    dup
    ldc.i4.0
    ldstr "0"
    stelem.ref
    dup
    ldc.i4.1
    ldstr ""
    stelem.ref
    ret
  }

  .method public hidebysig specialname rtspecialname instance void .ctor() cil managed
  {
    ldarg.0
    call instance void [mscorlib]System.Object::.ctor()
    ret
  }
}

// What 010 Methods.ComputeStatusCode runs when the licence server answers 2; no server answers.
.class public auto ansi beforefieldinit SecondaryType extends [mscorlib]System.Object
{
  .method public hidebysig instance void SecondaryMethod() cil managed
  {
    ret
  }

  .method public hidebysig specialname rtspecialname instance void .ctor() cil managed
  {
    ldarg.0
    call instance void [mscorlib]System.Object::.ctor()
    ret
  }
}

// The dongle and its licensed computations (008 MainForm, through ContextType).
.class public auto ansi beforefieldinit '1188' extends [mscorlib]System.Object
{
  // Opening the dongle (or its offline data): there is none.
  .method public hidebysig instance bool LocalDataOpen(unsigned int32 mode) cil managed
  {
    ldc.i4.0
    ret
  }

  // The name the dongle holds: none.
  .method public hidebysig instance string BookName() cil managed
  {
    ldstr ""
    ret
  }

  // Reading the dongle's fields fails: there is no dongle.
  .method public hidebysig instance string[] ReadAll() cil managed
  {
    ldstr "No licence dongle."
    newobj instance void [mscorlib]System.InvalidOperationException::.ctor(string)
    throw
  }

  // The online update of the dongle: 0, not updated (1 and 2 would be updates).
  .method public hidebysig instance int32 Set_Update(string mac, string roja, string droip, string dingwei) cil managed
  {
    ldc.i4.0
    ret
  }

  // Licensed computations: nothing is computed (no sizes, a negative parallel measure).
  .method public hidebysig instance float64[] Set_WH(float64[] ds, float64 W, float64 H) cil managed
  {
    ldnull
    ret
  }

  .method public hidebysig instance float64 Paral(float64 W) cil managed
  {
    ldc.r8 -1.
    ret
  }

  .method public hidebysig specialname rtspecialname instance void .ctor() cil managed
  {
    ldarg.0
    call instance void [mscorlib]System.Object::.ctor()
    ret
  }
}
