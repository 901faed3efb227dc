' Bit flags for a binding's direction; Both sets both bits, 1 Or 2 = 3.
Namespace Shapes.Blocks.Bacnet
  <Flags()> Public Enum SmartVueRegisterBindingDirection
    None = 0
    ObjectToRegister = 1
    RegisterToObject = CInt(2 ^ 1)
    Both = ObjectToRegister Or RegisterToObject
  End Enum

End Namespace
