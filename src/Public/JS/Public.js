// 留言本页面脚本: 登陆, 留言检查, 以及管理员的无刷新操作 (编辑 删除 回复 固顶 封锁IP)
// 每个操作用 XMLHttpRequest 发往 DataSql.aspx 中 NewMessage 处理的 action

//-- Send --
// 发送请求, 把服务器的回答交给 done
// data 为 null 时用 GET, 否则以表单方式 POST
//-- --
function Send(query, data, done) {
    var xhr = new XMLHttpRequest();
    xhr.open(data == null ? "GET" : "POST", "DataSql.aspx?action=" + query, true);
    if (data != null) xhr.setRequestHeader("Content-Type", "application/x-www-form-urlencoded");
    xhr.onreadystatechange = function () {
        if (xhr.readyState == 4) done(xhr.status == 200 ? xhr.responseText : "请求失败(" + xhr.status + ")");
    };
    xhr.send(data);
}

//-- Login --
// 管理登陆: 输入用户名和密码, 登陆成功后刷新页面
//-- --
function Login(link) {
    var name = prompt("用户名:", "");
    if (name == null) return;
    var pass = prompt("密码:", "");
    if (pass == null) return;
    Send("Login", "UserName=" + encodeURIComponent(name) + "&Password=" + encodeURIComponent(pass), function (text) {
        alert(text);
        if (text == "登陆成功!") location.reload();
    });
}

//-- Check --
// 提交留言前检查: 与服务器的规则相同
//-- --
function Check(form) {
    var rules = [["Guest", 20, "用户呢称不能为空,并且不能多余20字！"],
                 ["Title", 100, "主题不能为空,并且不能多余100字！"],
                 ["Content", 4000, "内容不能为空,并且不能多余4000字！"]];
    for (var i = 0; i < rules.length; i++) {
        var value = form[rules[i][0]].value.replace(/^ +| +$/g, "");
        if (value == "" || value.length > rules[i][1]) {
            alert(rules[i][2]);
            return false;
        }
    }
    return true;
}

//-- ShowEdit --
// 编辑留言内容, 成功后换掉单元格里的内容
//-- --
function ShowEdit(cell, id) {
    var content = prompt("编辑留言内容:", cell.textContent);
    if (content != null) {
        Send("UpajaxContent&ID=" + id, "Content=" + encodeURIComponent(content), function (text) {
            if (text == "") cell.textContent = content; else alert(text);
        });
    }
    return false;
}

//-- Deltable --
// 删除留言, 成功后去掉它的表格
//-- --
function Deltable(table, id) {
    if (!confirm("确定删除这条留言吗?")) return;
    Send("DelajaxContent&ID=" + id, null, function (text) {
        alert(text);
        if (text == "删除成功!") table.parentNode.removeChild(table);
    });
}

//-- Return --
// 回复留言, 成功后把回复放在第三行, 与 ShowMes 输出的位置相同
//-- --
function Return(table, id) {
    var reply = prompt("回复留言:", "");
    if (reply == null) return;
    Send("UpajaxReturn&ID=" + id, "Return=" + encodeURIComponent(reply), function (text) {
        if (text != "") { alert(text); return; }
        var row = table.rows[2];
        if (row.cells.length == 0) {
            var cell = row.insertCell(0);
            cell.className = "bottomborder";
            cell.colSpan = 3;
            table.rows[1].cells[0].rowSpan = 2;
        }
        row.cells[0].textContent = reply;
    });
}

//-- TopAll --
// 固顶或取消固顶, 回答是留言人的名字 (固顶时带 (固顶))
//-- --
function TopAll(cell, id) {
    Send("TopajaxReturn&ID=" + id, null, function (text) {
        var answer = document.createElement("div");
        answer.innerHTML = text;
        if (answer.textContent.replace("(固顶)", "") == cell.textContent.replace("(固顶)", "")) cell.innerHTML = text;
        else alert(text);
    });
}

//-- LocalIP --
// 锁定或开放留言人的 IP
//-- --
function LocalIP(id) {
    Send("LocalpajaxReturn&id=" + id, null, function (text) { alert(text); });
}
