Namespace Shapes.Blocks

        ''' <summary>
        ''' Built-in categories run from 1 to 18; NotDefined sits at 255 and User at 1000, apart
        ''' from that range.
        ''' </summary>
        Public Enum BlockCategory
            [General] = 1
            [Hvac] = 2
            [Input] = 3
            [Output] = 4
            [Constant] = 5
            [Variable] = 6
            [Custom] = 7
            [Time] = 8
            [Comparator] = 9
            [Logic] = 10
            [Math] = 11
            [VAV] = 12
            [SnvtConversion] = 13
            [NetworkVariableInput] = 14
            [NetworkVariableOutput] = 15
            [Wireless] = 16
            [SmartSensor] = 17
            [Generics] = 18
            ''' <summary> Categories of the IP2 blocks (values chosen: no file settles them). </summary>
            [ApplicationSpecificCategory] = 341
            [IntegratedValue] = 342
            [Marathon] = 343
            [Maintain] = 344
            ''' <summary> Category of the IP platform plug-ins' blocks (value chosen: no file settles it). </summary>
            [IP] = 345
            [Miscellaneous] = 346
            [Device] = 347
            ''' <summary> Categories of the nLight plug-in's blocks (values chosen: no file settles them). </summary>
            [Gateway] = 348
            [IPSecondary] = 349
            [FieldInterface] = 350
            [NotDefined] = 255
            [User] = 1000
        End Enum

End Namespace
