Option Explicit On

Imports Braretix.Shared.Data.Attributes

Namespace Lon.Xif
    ''' <summary>
    ''' Fields of the Configuration line of a message tag, linked from MessageTagLines and
    ''' FileLines. Members are numbered implicitly from 0 to 12 by position, so inserting or
    ''' reordering one renumbers all that follow. All members except Bindable carry a fixed
    ''' ConstantValueAttribute, so Bindable is the only field left to choose.
    ''' </summary>
    Public Enum MessageTagConfiguration

		''' <summary>
		''' !offline_only | offline_only
		''' Default: offline_only
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.OfflineOnly, 0, "Offline or Online")>
		OfflineOnly

		''' <summary>
		''' configuration | !configuration
		''' Default: !configuration
		''' </summary>
		<BooleanValue(MessageTagConfiguration.Bindable, "Bindable")>
		Bindable

		''' <summary>
		''' bindable | !bindable
		''' Default: bindable
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.ReservedFieldOne, 63, "Reserved Field")>
		ReservedFieldOne

		''' <summary>
		''' output | input
		''' Default: output
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.Direction, 1, "Reserved Field")>
		Direction

		''' <summary>
		''' !service_type | service_type
		''' Default: !service_type
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.DefaultServiceType, 0, "Reserved Field")>
		DefaultServiceType

		''' <summary>
		''' service_type | !service_type | default_service_type
		''' Default: service_type
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.ServiceTypeChangeable, 1, "Reserved Field")>
		ServiceTypeChangeable

		''' <summary>
		''' !use_authentication | use_authentication
		''' Default: !use_authentication
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.UseAuthenticationByDefault, 0, "Reserved Field")>
		UseAuthenticationByDefault

		''' <summary>
		''' use_authentication | !use_authentication | default_use_authentication
		''' Default: use_authentication
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.UseAuthenticationChangeable, 1, "Reserved Field")>
		UseAuthenticationChangeable

		''' <summary>
		''' use_authentication | !use_authentication | default_use_authentication
		''' Default: use_authentication
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.UsePriorityByDefault, 0, "Reserved Field")>
		UsePriorityByDefault

		''' <summary>
		''' use_priority | !use_priority
		''' Default: use_priority
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.UsePriorityChangeable, 1, "Reserved Field")>
		UsePriorityChangeable

		''' <summary>
		''' !polled | polled
		''' Default: !polled
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.Polled, 0, "Reserved Field")>
		Polled

		''' <summary>
		''' !synchronized | synchronized
		''' Default: !synchronized
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.Synchronized, 0, "Reserved Field")>
		Synchronized

		''' <summary>
		''' Configuration is last (value 12), so the members above keep 0 to 11. Its constant is 0,
		''' as for OfflineOnly, Polled and Synchronized.
		''' </summary>
		<ConstantValueAttribute(MessageTagConfiguration.Configuration, 0, "Reserved Field")>
		Configuration

    End Enum

End Namespace
