namespace sellaTia.Brararex.Voda
{
    partial class sellaTiaObvebexTools
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tcTab = new System.Windows.Forms.TabControl();
            this.tpRegFunc = new System.Windows.Forms.TabPage();
            this.lblFillPipeProperty_node = new System.Windows.Forms.Label();
            this.cbFillPipeProperty_pipe = new System.Windows.Forms.ComboBox();
            this.cbFillPipeProperty_node = new System.Windows.Forms.ComboBox();
            this.lblFillPipeProperty_pipe = new System.Windows.Forms.Label();
            this.rbFillPipePropertyByNode = new System.Windows.Forms.RadioButton();
            this.rbMaterialRegeneration = new System.Windows.Forms.RadioButton();
            this.cbNodeInflowAssignment_SelectedNodeInflows = new System.Windows.Forms.CheckBox();
            this.cbNodeInflowAssignment_SelectedNodes = new System.Windows.Forms.CheckBox();
            this.cbFillNodeProperty = new System.Windows.Forms.ComboBox();
            this.rbNodeInflowAssignment = new System.Windows.Forms.RadioButton();
            this.rbFillNodePropertyByNode = new System.Windows.Forms.RadioButton();
            this.nudFillNodeProperty = new System.Windows.Forms.NumericUpDown();
            this.lblFillNodeProperty = new System.Windows.Forms.Label();
            this.tpSimplFunc = new System.Windows.Forms.TabPage();
            this.cbJoinSelectedPipeOverSelectedConnection_prumer = new System.Windows.Forms.CheckBox();
            this.cbJoinSelectedPipeOverSelectedConnection_c_material = new System.Windows.Forms.CheckBox();
            this.cbJoinSelectedPipeOverSelectedConnection = new System.Windows.Forms.ComboBox();
            this.rbJoinSelectedPipeOverSelectedConnection = new System.Windows.Forms.RadioButton();
            this.tpSelectionTools = new System.Windows.Forms.TabPage();
            this.cbSelectedPipesInsertNode_SubType = new System.Windows.Forms.ComboBox();
            this.cbSelectedPipesInsertNode_location = new System.Windows.Forms.ComboBox();
            this.rbSelectedPipesInsertNode = new System.Windows.Forms.RadioButton();
            this.nudSelectedPipesInsertNode = new System.Windows.Forms.NumericUpDown();
            this.lblSelectedPipesInsertNode = new System.Windows.Forms.Label();
            this.rbSelectedPipesCutByNodeInVertexes = new System.Windows.Forms.RadioButton();
            this.rbSelectedPipesCutInVertexes = new System.Windows.Forms.RadioButton();
            this.rbSelectionShowLongProfileWINPLAN = new System.Windows.Forms.RadioButton();
            this.rbShowTableLongProfileOfSelection = new System.Windows.Forms.RadioButton();
            this.rbChangeSelectedPipesDirection = new System.Windows.Forms.RadioButton();
            this.rbSelectionShowLongProfile = new System.Windows.Forms.RadioButton();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.cmdApply = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.rbUpdatePipeVertexes = new System.Windows.Forms.RadioButton();
            this.tcTab.SuspendLayout();
            this.tpRegFunc.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudFillNodeProperty)).BeginInit();
            this.tpSimplFunc.SuspendLayout();
            this.tpSelectionTools.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudSelectedPipesInsertNode)).BeginInit();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tcTab
            // 
            this.tcTab.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tcTab.Appearance = System.Windows.Forms.TabAppearance.FlatButtons;
            this.tcTab.Controls.Add(this.tpRegFunc);
            this.tcTab.Controls.Add(this.tpSimplFunc);
            this.tcTab.Controls.Add(this.tpSelectionTools);
            this.tcTab.Location = new System.Drawing.Point(5, 5);
            this.tcTab.Name = "tcTab";
            this.tcTab.SelectedIndex = 0;
            this.tcTab.Size = new System.Drawing.Size(545, 377);
            this.tcTab.TabIndex = 1;
            // 
            // tpRegFunc
            // 
            this.tpRegFunc.Controls.Add(this.lblFillPipeProperty_node);
            this.tpRegFunc.Controls.Add(this.cbFillPipeProperty_pipe);
            this.tpRegFunc.Controls.Add(this.cbFillPipeProperty_node);
            this.tpRegFunc.Controls.Add(this.lblFillPipeProperty_pipe);
            this.tpRegFunc.Controls.Add(this.rbFillPipePropertyByNode);
            this.tpRegFunc.Controls.Add(this.rbMaterialRegeneration);
            this.tpRegFunc.Controls.Add(this.cbNodeInflowAssignment_SelectedNodeInflows);
            this.tpRegFunc.Controls.Add(this.cbNodeInflowAssignment_SelectedNodes);
            this.tpRegFunc.Controls.Add(this.cbFillNodeProperty);
            this.tpRegFunc.Controls.Add(this.rbNodeInflowAssignment);
            this.tpRegFunc.Controls.Add(this.rbFillNodePropertyByNode);
            this.tpRegFunc.Controls.Add(this.nudFillNodeProperty);
            this.tpRegFunc.Controls.Add(this.lblFillNodeProperty);
            this.tpRegFunc.Location = new System.Drawing.Point(4, 25);
            this.tpRegFunc.Name = "tpRegFunc";
            this.tpRegFunc.Padding = new System.Windows.Forms.Padding(3);
            this.tpRegFunc.Size = new System.Drawing.Size(537, 348);
            this.tpRegFunc.TabIndex = 0;
            this.tpRegFunc.Text = "Regenerační funkce";
            this.tpRegFunc.UseVisualStyleBackColor = true;
            // 
            // lblFillPipeProperty_node
            // 
            this.lblFillPipeProperty_node.AutoSize = true;
            this.lblFillPipeProperty_node.Location = new System.Drawing.Point(215, 105);
            this.lblFillPipeProperty_node.Name = "lblFillPipeProperty_node";
            this.lblFillPipeProperty_node.Size = new System.Drawing.Size(47, 13);
            this.lblFillPipeProperty_node.TabIndex = 31;
            this.lblFillPipeProperty_node.Text = "= v_uzel";
            // 
            // cbFillPipeProperty_pipe
            // 
            this.cbFillPipeProperty_pipe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFillPipeProperty_pipe.FormattingEnabled = true;
            this.cbFillPipeProperty_pipe.Location = new System.Drawing.Point(79, 102);
            this.cbFillPipeProperty_pipe.Name = "cbFillPipeProperty_pipe";
            this.cbFillPipeProperty_pipe.Size = new System.Drawing.Size(130, 21);
            this.cbFillPipeProperty_pipe.TabIndex = 29;
            // 
            // cbFillPipeProperty_node
            // 
            this.cbFillPipeProperty_node.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFillPipeProperty_node.FormattingEnabled = true;
            this.cbFillPipeProperty_node.Location = new System.Drawing.Point(268, 102);
            this.cbFillPipeProperty_node.Name = "cbFillPipeProperty_node";
            this.cbFillPipeProperty_node.Size = new System.Drawing.Size(130, 21);
            this.cbFillPipeProperty_node.TabIndex = 30;
            // 
            // lblFillPipeProperty_pipe
            // 
            this.lblFillPipeProperty_pipe.AutoSize = true;
            this.lblFillPipeProperty_pipe.Location = new System.Drawing.Point(22, 105);
            this.lblFillPipeProperty_pipe.Name = "lblFillPipeProperty_pipe";
            this.lblFillPipeProperty_pipe.Size = new System.Drawing.Size(51, 13);
            this.lblFillPipeProperty_pipe.TabIndex = 28;
            this.lblFillPipeProperty_pipe.Text = "v_potrubi";
            // 
            // rbFillPipePropertyByNode
            // 
            this.rbFillPipePropertyByNode.AutoSize = true;
            this.rbFillPipePropertyByNode.Location = new System.Drawing.Point(6, 79);
            this.rbFillPipePropertyByNode.Name = "rbFillPipePropertyByNode";
            this.rbFillPipePropertyByNode.Size = new System.Drawing.Size(475, 17);
            this.rbFillPipePropertyByNode.TabIndex = 27;
            this.rbFillPipePropertyByNode.Text = "Doplnění vlastnosti vybraných potrubí podle vybraných napojených uzlů s vyplněnou vlastností";
            this.rbFillPipePropertyByNode.UseVisualStyleBackColor = true;
            // 
            // rbMaterialRegeneration
            // 
            this.rbMaterialRegeneration.AutoSize = true;
            this.rbMaterialRegeneration.Checked = true;
            this.rbMaterialRegeneration.Location = new System.Drawing.Point(6, 6);
            this.rbMaterialRegeneration.Name = "rbMaterialRegeneration";
            this.rbMaterialRegeneration.Size = new System.Drawing.Size(168, 17);
            this.rbMaterialRegeneration.TabIndex = 26;
            this.rbMaterialRegeneration.TabStop = true;
            this.rbMaterialRegeneration.Text = "Přiřazení a doplnění materiálu";
            this.rbMaterialRegeneration.UseVisualStyleBackColor = true;
            // 
            // cbNodeInflowAssignment_SelectedNodeInflows
            // 
            this.cbNodeInflowAssignment_SelectedNodeInflows.AutoSize = true;
            this.cbNodeInflowAssignment_SelectedNodeInflows.Location = new System.Drawing.Point(24, 152);
            this.cbNodeInflowAssignment_SelectedNodeInflows.Name = "cbNodeInflowAssignment_SelectedNodeInflows";
            this.cbNodeInflowAssignment_SelectedNodeInflows.Size = new System.Drawing.Size(165, 17);
            this.cbNodeInflowAssignment_SelectedNodeInflows.TabIndex = 24;
            this.cbNodeInflowAssignment_SelectedNodeInflows.Text = "Jen pro vybrané uzlové vtoky";
            this.cbNodeInflowAssignment_SelectedNodeInflows.UseVisualStyleBackColor = true;
            // 
            // cbNodeInflowAssignment_SelectedNodes
            // 
            this.cbNodeInflowAssignment_SelectedNodes.AutoSize = true;
            this.cbNodeInflowAssignment_SelectedNodes.Location = new System.Drawing.Point(24, 175);
            this.cbNodeInflowAssignment_SelectedNodes.Name = "cbNodeInflowAssignment_SelectedNodes";
            this.cbNodeInflowAssignment_SelectedNodes.Size = new System.Drawing.Size(123, 17);
            this.cbNodeInflowAssignment_SelectedNodes.TabIndex = 23;
            this.cbNodeInflowAssignment_SelectedNodes.Text = "Jen pro vybrané uzly";
            this.cbNodeInflowAssignment_SelectedNodes.UseVisualStyleBackColor = true;
            // 
            // cbFillNodeProperty
            // 
            this.cbFillNodeProperty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbFillNodeProperty.FormattingEnabled = true;
            this.cbFillNodeProperty.Location = new System.Drawing.Point(25, 52);
            this.cbFillNodeProperty.Name = "cbFillNodeProperty";
            this.cbFillNodeProperty.Size = new System.Drawing.Size(160, 21);
            this.cbFillNodeProperty.TabIndex = 24;
            // 
            // rbNodeInflowAssignment
            // 
            this.rbNodeInflowAssignment.AutoSize = true;
            this.rbNodeInflowAssignment.Location = new System.Drawing.Point(6, 129);
            this.rbNodeInflowAssignment.Name = "rbNodeInflowAssignment";
            this.rbNodeInflowAssignment.Size = new System.Drawing.Size(328, 17);
            this.rbNodeInflowAssignment.TabIndex = 10;
            this.rbNodeInflowAssignment.Text = "Přiřazení uzlového vtoku (nejbližší šachta na nejbližším potrubí)";
            this.rbNodeInflowAssignment.UseVisualStyleBackColor = true;
            // 
            // rbFillNodePropertyByNode
            // 
            this.rbFillNodePropertyByNode.AutoSize = true;
            this.rbFillNodePropertyByNode.Location = new System.Drawing.Point(6, 29);
            this.rbFillNodePropertyByNode.Name = "rbFillNodePropertyByNode";
            this.rbFillNodePropertyByNode.Size = new System.Drawing.Size(403, 17);
            this.rbFillNodePropertyByNode.TabIndex = 1;
            this.rbFillNodePropertyByNode.Text = "Doplnění vlastnosti vybraných uzlů podle nejbližšího uzlu s vyplněnou vlastností";
            this.rbFillNodePropertyByNode.UseVisualStyleBackColor = true;
            // 
            // nudFillNodeProperty
            // 
            this.nudFillNodeProperty.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.nudFillNodeProperty.DecimalPlaces = 1;
            this.nudFillNodeProperty.Increment = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.nudFillNodeProperty.Location = new System.Drawing.Point(277, 53);
            this.nudFillNodeProperty.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.nudFillNodeProperty.Name = "nudFillNodeProperty";
            this.nudFillNodeProperty.Size = new System.Drawing.Size(44, 20);
            this.nudFillNodeProperty.TabIndex = 22;
            this.nudFillNodeProperty.Value = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            // 
            // lblFillNodeProperty
            // 
            this.lblFillNodeProperty.AutoSize = true;
            this.lblFillNodeProperty.Location = new System.Drawing.Point(191, 55);
            this.lblFillNodeProperty.Name = "lblFillNodeProperty";
            this.lblFillNodeProperty.Size = new System.Drawing.Size(152, 13);
            this.lblFillNodeProperty.TabIndex = 23;
            this.lblFillNodeProperty.Text = "ve vzdálenosti <    00.00     [m]";
            // 
            // tpSimplFunc
            // 
            this.tpSimplFunc.Controls.Add(this.cbJoinSelectedPipeOverSelectedConnection_prumer);
            this.tpSimplFunc.Controls.Add(this.cbJoinSelectedPipeOverSelectedConnection_c_material);
            this.tpSimplFunc.Controls.Add(this.cbJoinSelectedPipeOverSelectedConnection);
            this.tpSimplFunc.Controls.Add(this.rbJoinSelectedPipeOverSelectedConnection);
            this.tpSimplFunc.Location = new System.Drawing.Point(4, 25);
            this.tpSimplFunc.Name = "tpSimplFunc";
            this.tpSimplFunc.Padding = new System.Windows.Forms.Padding(3);
            this.tpSimplFunc.Size = new System.Drawing.Size(537, 348);
            this.tpSimplFunc.TabIndex = 3;
            this.tpSimplFunc.Text = "Simplifikace";
            this.tpSimplFunc.UseVisualStyleBackColor = true;
            // 
            // cbJoinSelectedPipeOverSelectedConnection_prumer
            // 
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.AutoSize = true;
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.Checked = true;
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.Location = new System.Drawing.Point(26, 29);
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.Name = "cbJoinSelectedPipeOverSelectedConnection_prumer";
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.Size = new System.Drawing.Size(132, 17);
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.TabIndex = 26;
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.Text = "Shodný atribut: průměr";
            this.cbJoinSelectedPipeOverSelectedConnection_prumer.UseVisualStyleBackColor = true;
            // 
            // cbJoinSelectedPipeOverSelectedConnection_c_material
            // 
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.AutoSize = true;
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.Checked = true;
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.Location = new System.Drawing.Point(26, 52);
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.Name = "cbJoinSelectedPipeOverSelectedConnection_c_material";
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.Size = new System.Drawing.Size(136, 17);
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.TabIndex = 25;
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.Text = "Shodný atribut: materiál";
            this.cbJoinSelectedPipeOverSelectedConnection_c_material.UseVisualStyleBackColor = true;
            // 
            // cbJoinSelectedPipeOverSelectedConnection
            // 
            this.cbJoinSelectedPipeOverSelectedConnection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbJoinSelectedPipeOverSelectedConnection.FormattingEnabled = true;
            this.cbJoinSelectedPipeOverSelectedConnection.Location = new System.Drawing.Point(340, 5);
            this.cbJoinSelectedPipeOverSelectedConnection.Name = "cbJoinSelectedPipeOverSelectedConnection";
            this.cbJoinSelectedPipeOverSelectedConnection.Size = new System.Drawing.Size(90, 21);
            this.cbJoinSelectedPipeOverSelectedConnection.TabIndex = 15;
            // 
            // rbJoinSelectedPipeOverSelectedConnection
            // 
            this.rbJoinSelectedPipeOverSelectedConnection.AutoSize = true;
            this.rbJoinSelectedPipeOverSelectedConnection.Checked = true;
            this.rbJoinSelectedPipeOverSelectedConnection.Location = new System.Drawing.Point(6, 6);
            this.rbJoinSelectedPipeOverSelectedConnection.Name = "rbJoinSelectedPipeOverSelectedConnection";
            this.rbJoinSelectedPipeOverSelectedConnection.Size = new System.Drawing.Size(328, 17);
            this.rbJoinSelectedPipeOverSelectedConnection.TabIndex = 0;
            this.rbJoinSelectedPipeOverSelectedConnection.TabStop = true;
            this.rbJoinSelectedPipeOverSelectedConnection.Text = "Sloučit vybraná potrubí s potrubím napojeným přes vybrané uzly";
            this.rbJoinSelectedPipeOverSelectedConnection.UseVisualStyleBackColor = true;
            // 
            // tpSelectionTools
            // 
            this.tpSelectionTools.Controls.Add(this.rbUpdatePipeVertexes);
            this.tpSelectionTools.Controls.Add(this.cbSelectedPipesInsertNode_SubType);
            this.tpSelectionTools.Controls.Add(this.cbSelectedPipesInsertNode_location);
            this.tpSelectionTools.Controls.Add(this.rbSelectedPipesInsertNode);
            this.tpSelectionTools.Controls.Add(this.nudSelectedPipesInsertNode);
            this.tpSelectionTools.Controls.Add(this.lblSelectedPipesInsertNode);
            this.tpSelectionTools.Controls.Add(this.rbSelectedPipesCutByNodeInVertexes);
            this.tpSelectionTools.Controls.Add(this.rbSelectedPipesCutInVertexes);
            this.tpSelectionTools.Controls.Add(this.rbSelectionShowLongProfileWINPLAN);
            this.tpSelectionTools.Controls.Add(this.rbShowTableLongProfileOfSelection);
            this.tpSelectionTools.Controls.Add(this.rbChangeSelectedPipesDirection);
            this.tpSelectionTools.Controls.Add(this.rbSelectionShowLongProfile);
            this.tpSelectionTools.Location = new System.Drawing.Point(4, 25);
            this.tpSelectionTools.Name = "tpSelectionTools";
            this.tpSelectionTools.Padding = new System.Windows.Forms.Padding(3);
            this.tpSelectionTools.Size = new System.Drawing.Size(537, 348);
            this.tpSelectionTools.TabIndex = 1;
            this.tpSelectionTools.Text = "Práce s výběrem";
            this.tpSelectionTools.UseVisualStyleBackColor = true;
            // 
            // cbSelectedPipesInsertNode_SubType
            // 
            this.cbSelectedPipesInsertNode_SubType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectedPipesInsertNode_SubType.FormattingEnabled = true;
            this.cbSelectedPipesInsertNode_SubType.Location = new System.Drawing.Point(245, 143);
            this.cbSelectedPipesInsertNode_SubType.Name = "cbSelectedPipesInsertNode_SubType";
            this.cbSelectedPipesInsertNode_SubType.Size = new System.Drawing.Size(160, 21);
            this.cbSelectedPipesInsertNode_SubType.TabIndex = 29;
            // 
            // cbSelectedPipesInsertNode_location
            // 
            this.cbSelectedPipesInsertNode_location.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbSelectedPipesInsertNode_location.FormattingEnabled = true;
            this.cbSelectedPipesInsertNode_location.Location = new System.Drawing.Point(245, 166);
            this.cbSelectedPipesInsertNode_location.Name = "cbSelectedPipesInsertNode_location";
            this.cbSelectedPipesInsertNode_location.Size = new System.Drawing.Size(160, 21);
            this.cbSelectedPipesInsertNode_location.TabIndex = 28;
            // 
            // rbSelectedPipesInsertNode
            // 
            this.rbSelectedPipesInsertNode.AutoSize = true;
            this.rbSelectedPipesInsertNode.Location = new System.Drawing.Point(6, 144);
            this.rbSelectedPipesInsertNode.Name = "rbSelectedPipesInsertNode";
            this.rbSelectedPipesInsertNode.Size = new System.Drawing.Size(197, 17);
            this.rbSelectedPipesInsertNode.TabIndex = 25;
            this.rbSelectedPipesInsertNode.Text = "Vložit do vybraných úseků uzel typu:";
            this.rbSelectedPipesInsertNode.UseVisualStyleBackColor = true;
            // 
            // nudSelectedPipesInsertNode
            // 
            this.nudSelectedPipesInsertNode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.nudSelectedPipesInsertNode.DecimalPlaces = 1;
            this.nudSelectedPipesInsertNode.Increment = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.nudSelectedPipesInsertNode.Location = new System.Drawing.Point(110, 167);
            this.nudSelectedPipesInsertNode.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            this.nudSelectedPipesInsertNode.Name = "nudSelectedPipesInsertNode";
            this.nudSelectedPipesInsertNode.Size = new System.Drawing.Size(44, 20);
            this.nudSelectedPipesInsertNode.TabIndex = 26;
            this.nudSelectedPipesInsertNode.Value = new decimal(new int[] {
            5,
            0,
            0,
            65536});
            // 
            // lblSelectedPipesInsertNode
            // 
            this.lblSelectedPipesInsertNode.AutoSize = true;
            this.lblSelectedPipesInsertNode.Location = new System.Drawing.Point(24, 169);
            this.lblSelectedPipesInsertNode.Name = "lblSelectedPipesInsertNode";
            this.lblSelectedPipesInsertNode.Size = new System.Drawing.Size(173, 13);
            this.lblSelectedPipesInsertNode.TabIndex = 27;
            this.lblSelectedPipesInsertNode.Text = "ve vzdálenosti =    00.00     [m] od :";
            // 
            // rbSelectedPipesCutByNodeInVertexes
            // 
            this.rbSelectedPipesCutByNodeInVertexes.AutoSize = true;
            this.rbSelectedPipesCutByNodeInVertexes.Location = new System.Drawing.Point(6, 98);
            this.rbSelectedPipesCutByNodeInVertexes.Name = "rbSelectedPipesCutByNodeInVertexes";
            this.rbSelectedPipesCutByNodeInVertexes.Size = new System.Drawing.Size(314, 17);
            this.rbSelectedPipesCutByNodeInVertexes.TabIndex = 13;
            this.rbSelectedPipesCutByNodeInVertexes.Text = "Rozdělit vybrané lomené úseky existujícími uzly ve vrcholech";
            this.rbSelectedPipesCutByNodeInVertexes.UseVisualStyleBackColor = true;
            // 
            // rbSelectedPipesCutInVertexes
            // 
            this.rbSelectedPipesCutInVertexes.AutoSize = true;
            this.rbSelectedPipesCutInVertexes.Location = new System.Drawing.Point(6, 121);
            this.rbSelectedPipesCutInVertexes.Name = "rbSelectedPipesCutInVertexes";
            this.rbSelectedPipesCutInVertexes.Size = new System.Drawing.Size(322, 17);
            this.rbSelectedPipesCutInVertexes.TabIndex = 12;
            this.rbSelectedPipesCutInVertexes.Text = "Rozdělit vybrané lomené úseky ve vrcholech (vytvořením uzlů)";
            this.rbSelectedPipesCutInVertexes.UseVisualStyleBackColor = true;
            // 
            // rbSelectionShowLongProfileWINPLAN
            // 
            this.rbSelectionShowLongProfileWINPLAN.AutoSize = true;
            this.rbSelectionShowLongProfileWINPLAN.Location = new System.Drawing.Point(6, 52);
            this.rbSelectionShowLongProfileWINPLAN.Name = "rbSelectionShowLongProfileWINPLAN";
            this.rbSelectionShowLongProfileWINPLAN.Size = new System.Drawing.Size(366, 17);
            this.rbSelectionShowLongProfileWINPLAN.TabIndex = 1;
            this.rbSelectionShowLongProfileWINPLAN.Text = "Zobrazit podélný profil v programu Podélné profily vodovodu (WINPLAN)";
            this.rbSelectionShowLongProfileWINPLAN.UseVisualStyleBackColor = true;
            // 
            // rbShowTableLongProfileOfSelection
            // 
            this.rbShowTableLongProfileOfSelection.AutoSize = true;
            this.rbShowTableLongProfileOfSelection.Location = new System.Drawing.Point(6, 75);
            this.rbShowTableLongProfileOfSelection.Name = "rbShowTableLongProfileOfSelection";
            this.rbShowTableLongProfileOfSelection.Size = new System.Drawing.Size(159, 17);
            this.rbShowTableLongProfileOfSelection.TabIndex = 2;
            this.rbShowTableLongProfileOfSelection.Text = "Zobrazit psaný podélný profil";
            this.rbShowTableLongProfileOfSelection.UseVisualStyleBackColor = true;
            // 
            // rbChangeSelectedPipesDirection
            // 
            this.rbChangeSelectedPipesDirection.AutoSize = true;
            this.rbChangeSelectedPipesDirection.Checked = true;
            this.rbChangeSelectedPipesDirection.Location = new System.Drawing.Point(6, 6);
            this.rbChangeSelectedPipesDirection.Name = "rbChangeSelectedPipesDirection";
            this.rbChangeSelectedPipesDirection.Size = new System.Drawing.Size(226, 17);
            this.rbChangeSelectedPipesDirection.TabIndex = 11;
            this.rbChangeSelectedPipesDirection.TabStop = true;
            this.rbChangeSelectedPipesDirection.Text = "U vybraných potrubí změnit směr proudění";
            this.rbChangeSelectedPipesDirection.UseVisualStyleBackColor = true;
            // 
            // rbSelectionShowLongProfile
            // 
            this.rbSelectionShowLongProfile.AutoSize = true;
            this.rbSelectionShowLongProfile.Location = new System.Drawing.Point(6, 29);
            this.rbSelectionShowLongProfile.Name = "rbSelectionShowLongProfile";
            this.rbSelectionShowLongProfile.Size = new System.Drawing.Size(128, 17);
            this.rbSelectionShowLongProfile.TabIndex = 0;
            this.rbSelectionShowLongProfile.Text = "Zobrazit podélný profil";
            this.rbSelectionShowLongProfile.UseVisualStyleBackColor = true;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.cmdApply, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.cmdCancel, 1, 0);
            this.TableLayoutPanel1.Location = new System.Drawing.Point(404, 388);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(146, 29);
            this.TableLayoutPanel1.TabIndex = 2;
            // 
            // cmdApply
            // 
            this.cmdApply.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmdApply.Location = new System.Drawing.Point(3, 3);
            this.cmdApply.Name = "cmdApply";
            this.cmdApply.Size = new System.Drawing.Size(67, 23);
            this.cmdApply.TabIndex = 0;
            this.cmdApply.Text = "Použít";
            this.cmdApply.Click += new System.EventHandler(this.cmdApply_Click);
            // 
            // cmdCancel
            // 
            this.cmdCancel.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmdCancel.Location = new System.Drawing.Point(76, 3);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Size = new System.Drawing.Size(67, 23);
            this.cmdCancel.TabIndex = 1;
            this.cmdCancel.Text = "Zavřít";
            this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
            // 
            // rbUpdatePipeVertexes
            // 
            this.rbUpdatePipeVertexes.AutoSize = true;
            this.rbUpdatePipeVertexes.Location = new System.Drawing.Point(6, 193);
            this.rbUpdatePipeVertexes.Name = "rbUpdatePipeVertexes";
            this.rbUpdatePipeVertexes.Size = new System.Drawing.Size(346, 17);
            this.rbUpdatePipeVertexes.TabIndex = 33;
            this.rbUpdatePipeVertexes.Text = "Doplnění Z souřadnice vrcholů potrubí na základě napojení na uzly";
            this.rbUpdatePipeVertexes.UseVisualStyleBackColor = true;
            // 
            // sellaTiaObvebexTools
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(562, 429);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Controls.Add(this.tcTab);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "sellaTiaObvebexTools";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Dialog funkcí";
            this.Load += new System.EventHandler(this.sellaTiaObvebexTools_Load);
            this.Shown += new System.EventHandler(this.sellaTiaObvebexTools_Shown);
            this.tcTab.ResumeLayout(false);
            this.tpRegFunc.ResumeLayout(false);
            this.tpRegFunc.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudFillNodeProperty)).EndInit();
            this.tpSimplFunc.ResumeLayout(false);
            this.tpSimplFunc.PerformLayout();
            this.tpSelectionTools.ResumeLayout(false);
            this.tpSelectionTools.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudSelectedPipesInsertNode)).EndInit();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        internal System.Windows.Forms.TabControl tcTab;
        internal System.Windows.Forms.TabPage tpRegFunc;
        internal System.Windows.Forms.RadioButton rbNodeInflowAssignment;
        internal System.Windows.Forms.RadioButton rbJoinSelectedPipeOverSelectedConnection;
        internal System.Windows.Forms.TabPage tpSimplFunc;
        internal System.Windows.Forms.RadioButton rbFillNodePropertyByNode;
        internal System.Windows.Forms.TabPage tpSelectionTools;
        internal System.Windows.Forms.RadioButton rbSelectionShowLongProfileWINPLAN;
        internal System.Windows.Forms.RadioButton rbShowTableLongProfileOfSelection;
        internal System.Windows.Forms.RadioButton rbSelectionShowLongProfile;
        internal System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.Button cmdApply;
        internal System.Windows.Forms.Button cmdCancel;
        internal System.Windows.Forms.RadioButton rbChangeSelectedPipesDirection;
        private System.Windows.Forms.NumericUpDown nudFillNodeProperty;
        private System.Windows.Forms.Label lblFillNodeProperty;
        internal System.Windows.Forms.ComboBox cbFillNodeProperty;
        private System.Windows.Forms.CheckBox cbNodeInflowAssignment_SelectedNodeInflows;
        private System.Windows.Forms.CheckBox cbNodeInflowAssignment_SelectedNodes;
        internal System.Windows.Forms.RadioButton rbMaterialRegeneration;
        internal System.Windows.Forms.RadioButton rbFillPipePropertyByNode;
        private System.Windows.Forms.Label lblFillPipeProperty_pipe;
        private System.Windows.Forms.Label lblFillPipeProperty_node;
        internal System.Windows.Forms.ComboBox cbFillPipeProperty_pipe;
        internal System.Windows.Forms.ComboBox cbFillPipeProperty_node;
        internal System.Windows.Forms.ComboBox cbJoinSelectedPipeOverSelectedConnection;
        private System.Windows.Forms.CheckBox cbJoinSelectedPipeOverSelectedConnection_prumer;
        private System.Windows.Forms.CheckBox cbJoinSelectedPipeOverSelectedConnection_c_material;
        internal System.Windows.Forms.RadioButton rbSelectedPipesCutInVertexes;
        internal System.Windows.Forms.RadioButton rbSelectedPipesCutByNodeInVertexes;
        internal System.Windows.Forms.ComboBox cbSelectedPipesInsertNode_SubType;
        internal System.Windows.Forms.ComboBox cbSelectedPipesInsertNode_location;
        internal System.Windows.Forms.RadioButton rbSelectedPipesInsertNode;
        private System.Windows.Forms.NumericUpDown nudSelectedPipesInsertNode;
        private System.Windows.Forms.Label lblSelectedPipesInsertNode;
        internal System.Windows.Forms.RadioButton rbUpdatePipeVertexes;
    }
}
